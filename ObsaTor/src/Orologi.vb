Public Class Orologi
    Inherits ClsB_Base.DBClass

#Region "Campi Database"
    ''' <summary>
    ''' Codice
    ''' la descrizione indicata può comparire sulla stampa dei documenti
    ''' </summary>
    Private _Codice As String

    Public Descri As String
    Public IsMensa As Boolean
    Public IsTempi As Boolean
#End Region

#Region "New"
    ''' <summary>
    ''' Inizializzazione
    ''' </summary>
    ''' <param name="CodInput">Codice</param>
    Public Sub New(Optional ByVal CodInput As String = "")

        ' operazioni di inizializzazione generica della classe
        SetPropertiesDefault()

        'se la classe deriva da gea, ha sempre la funzione e raccolta gestione
        If LormeTo.Gea.GBL_TABE00_GESTWND Then
            WindowGestione_DLL = "ObsaTor.dll"
            WindowGestione_Nome = "TABE08OROL_WPF"
            ' The grid lists only code and description, ordered by code.
            WindowGestione_SoloCampiInGriglia = {"TA_COD", "TA_DESCRI"}
            WindowGestione_OrderByGriglia = "TA_COD"
        End If
        ' inizializzazione della tabella delle classi
        Table = "TA_OROLOGIO"
        ' _Codice rappresenta il valore del campo che corrisponde alla chiave primaria della tabella
        _Codice = CodInput
        ' descrizione da utilizzare per la visualizzazione dell'oggetto della classe nel logcat
        DescrizioneOggettoDBClass = "Orologio Codice " & _Codice
        ' lettura record da database
        If _Codice <> "" Then
            ' The record is read only when a code is given. With an empty code the object keeps
            ' the defaults from SetPropertiesDefault.
            ReadTable()
        End If

    End Sub
#End Region

    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)

        ' TA_COD is the primary key. The same code is handed to the maintenance window as its key,
        ' so both always refer to the current record.
        TrattaCampi(TIPO, ListPrimaryKeys, "TA_COD", _Codice, "", 100)
        WindowGestione_PKey = _Codice

    End Sub

    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)

        TrattaCampi(TIPO, ListFields, "TA_DESCRI", Descri, "", 30,)
        TrattaCampi(TIPO, ListFields, "TA_MENSA", IsMensa, False, 10)
        TrattaCampi(TIPO, ListFields, "TA_TEMPI", IsTempi, False, 10, "Lavorazione" & vbCrLf & "Indica che l'orologio è stato installato in produzione e che le relative timbrature sono di Lavorazione")

    End Sub

#Region "Metodi Classe"

    ''' <summary>
    ''' Elimina 
    ''' </summary>
    ''' <param name="CodInput">Codice</param>
    ''' <param name="DeleteDetails">Indica se devono essere eliminati gli eventuali dettagli</param>
    ''' <param name="LabelValidate">Oggetto DBMaster che serve per la visualizzazione, in fase di validazione, della form su cui risiede il dbmaster</param>
    Public Function Elimina(ByVal CodInput As String, Optional ByVal DeleteDetails As Boolean = True,
                            Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NoVerify As Boolean = True) As Integer

        Elimina_Start(LabelValidate)

        ' The key comes from CodInput and replaces any code loaded in the constructor.
        _Codice = CodInput

        If DeleteDetails Then

        End If


        Return Elimina_Stop(DBCLASS_ULTERR)

    End Function

    ''' <summary>
    ''' Salva il record in tabella
    ''' </summary>
    ''' <param name="NoVerify">Salva solo se non occorre modificare (esiste già).</param>
    ''' <param name="DBM">Oggetto DBMaster da utilizzare per la connessione col database, se in SQL SERVER</param>
    ''' <param name="LabelValidate">Oggetto NON USATO</param>
    Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As ClsB_Base.DBMaster = Nothing,
                          Optional ByVal LabelValidate As Object = Nothing, Optional ByVal CodInput As String = "") As Integer

        ' An empty CodInput keeps the code set at construction. A new code is assigned before
        ' Salva_Start so the save works on it.
        If CodInput <> "" Then _Codice = CodInput
        Salva_Start(NoVerify, DBM, LabelValidate)

        Return Salva_Stop(DBCLASS_ULTERR)

    End Function

    Protected Overrides Function Salva_ValidaClasse() As Integer


        ' Clears any error left by a previous validation of this object.
        ValidateOnError = False
        ValidateError = ""

        If ValidateOnError Then
            Salva_ValidaClasse = ClsB_Base.ErrInt.NoValidate
        End If

    End Function

#End Region

End Class
