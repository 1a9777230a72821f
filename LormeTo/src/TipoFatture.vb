' Maps one row of TA_TIPOFATTURA, keyed by TA_COD, onto public fields that hold the document-type
' settings, and keeps a shared in-memory list of loaded instances in step with saves and deletes.
' The constructor fills defaults, reads the row when given a code, then normalizes FPA_TIPO and
' TIFOFATNUM after loading. The inherited DBClass machinery calls TrattaListaChiavi and
' TrattaListaCampi to bind columns to fields. Salva and Elimina wrap the base start/stop calls and
' refresh LormeTo.Gea.GetTipoFat_List only when DBCLASS_ULTERR is zero.
Imports ClsB_Base

''' <summary>
''' Each column is bound to a field below, so a new setting needs both a field and a TrattaCampi
''' call in TrattaListaCampi.
''' </summary>
Public Class TipoFatture
    Inherits DBClass

    ''' <summary>
    ''' Primary key value; it is set by the constructor, by Elimina and by Salva when given a code,
    ''' and is used for the list key and for WindowGestione_PKey.
    ''' </summary>
    Private _Codice As String
    Public Descri As String
    Public Modulo As String
    Public ModuliAlternativi As String
    Public TIFOFATNUM As Integer
    Public Serie As String
    Public NOTACREDITO As Boolean
    Public MOVMAG As Boolean
    Public MOVCONT As Boolean
    Public NO_SCADENZE As Boolean
    Public CORRISPETTIVI As Boolean
    Public INCLUDIINSPESOMETRO As Boolean
    ''' <summary>
    ''' Starts as "TD01" and is also "TD01" as the bound default, so an empty value only appears if
    ''' the stored column is empty.
    ''' </summary>
    Public FPA_TIPO As String = "TD01"

    Public Sub New(Optional ByVal CodInput As String = "")
        SetPropertiesDefault()

        '*** attivazione delle gestione automatiche delle schede ****
        If GBL_TABE00_GESTWND Then
            ' The grid shows only the listed columns, sorted by code; these settings are made only
            ' when GBL_TABE00_GESTWND is on.
            WindowGestione_DLL = "RentaRen.dll"
            WindowGestione_Nome = "TABE08TF_WPF"
            WindowGestione_SoloCampiInGriglia = New String() {"TA_COD", "TA_DESCRI", "TA_SERIE", "TA_MODULO", "TA_NOTACREDITO", "TA_MOVMAG", "TA_MOVCONT", "TA_NO_SCADENZE", "TA_CORRISPETTIVI", "TA_FPA_TIPO"}
            WindowGestione_OrderByGriglia = "TA_COD"
        End If
        '****************************************************************
        Table = "TA_TIPOFATTURA"
        _Codice = CodInput
        DescrizioneOggettoDBClass = "Tipo Fattura Codice " & _Codice

        ' With an empty code nothing is read and the fields keep their defaults.
        If _Codice <> "" Then
            ReadTable()
        End If

        ' A blank type after loading falls back by code: if the code equals
        ' GetGBL_TIPOFATTURA_NOTACREDITO() it becomes "TD04", otherwise "TD01".
        If (Conv(FPA_TIPO, VariantType.String) = "") Then
            If _Codice = GetGBL_TIPOFATTURA_NOTACREDITO() Then
                FPA_TIPO = "TD04"
            Else
                FPA_TIPO = "TD01"
            End If
        End If

        ' A stored TIFOFATNUM of 99 is turned into INCLUDIINSPESOMETRO = True with TIFOFATNUM = 0;
        ' for example a row with TA_TIFOFATNUM 99 and TA_INCLUDIINSPESOMETRO False loads as 0 and
        ' True.
        If (TIFOFATNUM = 99) Then
            INCLUDIINSPESOMETRO = True
            TIFOFATNUM = 0
        End If
    End Sub

    ''' <summary>
    ''' The same TIPO is passed on to TrattaCampi, so one method serves every operation the base
    ''' class asks for on the key.
    ''' </summary>
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        TrattaCampi(TIPO, ListPrimaryKeys, "TA_COD", _Codice, "", 2, "Codice" & vbCrLf & "Il codice identifica in modo univoco una registrazione" & vbCrLf & _
                                                           "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice")

        ' Keeps the management window's key equal to the current code each time the key is
        ' processed.
        WindowGestione_PKey = _Codice
    End Sub

    ''' <summary>
    ''' Every column goes through TrattaCampi with its field, a default, a size and help text, and
    ''' TIPO is passed through unchanged.
    ''' </summary>
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)
        TrattaCampi(TIPO, ListFields, "TA_DESCRI", Descri, "", 30, _
                    "Descrizione" & vbCrLf & _
                    "La descrizione indicata può comparire sulla stampa dei documenti")

        TrattaCampi(TIPO, ListFields, "TA_SERIE", Serie, "", 1, _
                    "Serie" & vbCrLf & _
                    "Serie di numerazione associata al tipo di documento emesso" & vbCrLf & _
                    "Per le fatture indica anche il sezionale del registro IVA in cui queste devono apparire" & vbCrLf & _
                    "Per gli Ordini se la serie non è inserita la numerazione è comune ai diversi tipo di documento" & vbCrLf & _
                    "e continuativa negli anni, se presente ogni numerazione si azzera all'inizio dell'anno")

        TrattaCampi(TIPO, ListFields, "TA_MODULO", Modulo, "", 10, _
                    "Modulo" & vbCrLf & _
                    "Modulo da utilizzare per la stampa dei documenti")

        TrattaCampi(TIPO, ListFields, "TA_MODULI_ALTERNATIVI", ModuliAlternativi, "", 32000, _
            "Elenco Moduli Alternativi" & vbCrLf & _
            "Elenco dei Moduli (Alternativi al modulo Base) per la stampa dei documenti" & vbCrLf & _
            "La stampa dei moduli alternativi permette di creare una serie di impostazioni di stampa diverse per lo stesso tipo di doumento" & vbCrLf & _
            "Ogni modulo avrà l'impostazione base modificabile nelle 'impostazioni di stampa'" & vbCrLf & _
            "Nel documento l'operatore potrà indicare se e quale modulo alternativo usare per la stampa" & vbCrLf & _
            "Indicare un solo nome di modulo alternativo per ogni riga senza altri parametri")

        TrattaCampi(TIPO, ListFields, "TA_MOVMAG", MOVMAG, False, 10, _
                    "Mov.Magazzino" & vbCrLf & _
                    "Determina la generazione di un movimento di magazzino quando si salva il documento" & vbCrLf & _
                    "Deve essere attivato per le fatture accompagnatorie e altri tipi che prevedono l'emissione del documento contestuale all'invio del materiale")

        TrattaCampi(TIPO, ListFields, "TA_MOVCONT", MOVCONT, False, 10, "Mov.Contabilità" & vbCrLf & _
                    "Determina la generazione di una scrittura di prima nota quando si salva il documento")

        TrattaCampi(TIPO, ListFields, "TA_NO_SCADENZE", NO_SCADENZE, False, 10, "NON Crea Scadenze" & vbCrLf & _
                    "Non genera le scadenze a seguito dell'emissione del documento")

        TrattaCampi(TIPO, ListFields, "TA_NOTACREDITO", NOTACREDITO, False, 10, "Nota di Credito" & vbCrLf & _
                    "Identifica un documento di accredito" & vbCrLf & _
                    "Le scritture di prima vengono eseguito con movimenti DARE/AVERE invertiti")

        TrattaCampi(TIPO, ListFields, "TA_CORRISPETTIVI", CORRISPETTIVI, False, 10, "Corrispettivi" & vbCrLf & _
                    "Identifica un documento di corrispettivo che viene incluso nel calcolo totale a fine giornata")

        TrattaCampi(TIPO, ListFields, "TA_FPA_TIPO", FPA_TIPO, "TD01", 4, "Tipo su Efattura" & vbCrLf & _
                    "Identifica il tipo di documento nella fattura elettronica" & vbCrLf & _
                    "I valori dei codici sono definiti dal Sistema Di Interscambio" & vbCrLf & _
                    "Per maggiori informazioni si consulti" & vbCrLf & _
                    "http://fatturapa.gov.it/export/fatturazione/it/index.htm")

        TrattaCampi(TIPO, ListFields, "TA_INCLUDIINSPESOMETRO", INCLUDIINSPESOMETRO, False, 10, "Includi su XML Esterometro")

        ' Bound with an empty help text; the constructor's 99 rule works on the value loaded here.
        TrattaCampi(TIPO, ListFields, "TA_TIFOFATNUM", TIFOFATNUM, 0, 10, "")

    End Sub

    ''' <summary>
    ''' The code to delete is taken from CodInput before the cache is updated, so the entry removed
    ''' is the one for that code.
    ''' </summary>
    Public Function Elimina(ByVal CodInput As String, Optional ByVal DeleteDetails As Boolean = True, _
                            Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NoVerify As Boolean = True) As Integer

        Elimina_Start(LabelValidate)
        _Codice = CodInput

        If DeleteDetails Then
        End If

        ' False removes the cached entry without adding it back.
        AggiornaGetClsList(False)
        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function

    ''' <summary>
    ''' A non-empty CodInput replaces the current code before saving; an empty one keeps the code
    ''' already set.
    ''' </summary>
    Public Function Salva(Optional ByVal NoVerify As Boolean = True, _
                          Optional ByVal DBM As DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, _
                          Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then _Codice = CodInput

        Salva_Start(NoVerify, DBM, LabelValidate)

        ' True puts this instance back into the list under its key after a successful save.
        AggiornaGetClsList(True)
        Return Salva_Stop(DBCLASS_ULTERR)
    End Function

    ''' <summary>
    ''' Clears the validation state and, since ValidateOnError is False when tested, returns 0,
    ''' adding no checks of its own.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer

        ValidateOnError = False
        ValidateError = ""

        If ValidateOnError Then Return ErrInt.NoValidate
        Return 0
    End Function

    ''' <summary>
    ''' Runs only when DBCLASS_ULTERR is 0, so a failed save or delete leaves the list unchanged;
    ''' any exception is caught and does not reach Salva or Elimina.
    ''' </summary>
    Private Sub AggiornaGetClsList(ByVal bIns As Boolean)
        Dim Key As String

        Try

            Key = LormeTo.Gea.GetKeyForClsList(_Codice)
            If DBCLASS_ULTERR = 0 Then
                ' Removing an existing entry first means the Add below never meets the same key
                ' twice, and Elimina leaves no entry.
                If LormeTo.Gea.GetTipoFat_List.Contains(Key) Then LormeTo.Gea.GetTipoFat_List.Remove(Key)
                If bIns Then LormeTo.Gea.GetTipoFat_List.Add(Me, Key)
            End If
        Catch ex As Exception
            Dim k As String
            k = ""
        End Try

    End Sub
End Class
