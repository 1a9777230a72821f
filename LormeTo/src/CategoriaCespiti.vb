''' <summary>
''' Maps one row of table TA_CATEGCESP, keyed by a private code, onto public fields for a
''' depreciation category. The constructor sets the table and grid settings, and it reads the row
''' only when a code is supplied. TrattaListaChiavi and TrattaListaCampi bind the key and each field
''' to its column for whatever operation TIPO names. Salva and Elimina set the key and then wrap the
''' base class Start and Stop calls. Two protected overrides add the class's own validation and its
''' empty-key check for saving.
''' </summary>
Public Class CategoriaCespiti
    Inherits ClsB_Base.DBClass

#Region "DICHIARAZIONI PRIVATE"
    ''' <summary>
    ''' Row key. The constructor, Salva and Elimina write it, and TrattaListaChiavi reads it.
    ''' </summary>
    Private _Codice As String
#End Region

#Region "DICHIARAZIONI PUBBLICHE"
    Public Descrizione As String
    ''' <summary>
    ''' PercAO, ContoAO and FondoAO form one set and PercAA, ContoAA and FondoAA a parallel set.
    ''' TrattaListaCampi binds them to the ordinary and the anticipated depreciation columns.
    ''' </summary>
    Public PercAO As Single
    Public ContoAO As String
    Public FondoAO As String
    Public PercAA As Single
    Public ContoAA As String
    Public FondoAA As String
#End Region


#Region "COSTRUTTORE"
    Public Sub New(Optional ByVal CodInput As String = "")

        MyBase.SetPropertiesDefault()
        ' Grid window settings are applied only when the global GBL_TABE00_GESTWND flag is on. The
        ' grid then shows the code, the description and the three ordinary-depreciation columns,
        ' ordered by code.
        If GBL_TABE00_GESTWND = True Then
            WindowGestione_DLL = "RentaRen.dll"
            WindowGestione_Nome = "TABE08CCESP_WPF"
            WindowGestione_SoloCampiInGriglia = New String() {"TA_COD", "TA_DESCRI", "TA_PERC_AO", "TA_CONTO_AO", "TA_FONDO_AO"}

            WindowGestione_OrderByGriglia = "TA_COD"
        End If

        Me.Table = "TA_CATEGCESP"
        Me._Codice = CodInput

        ' The description is built before any read, so with an empty code it ends in a blank.
        Me.DescrizioneOggettoDBClass = "Categoria Cespiti Codice " + Me._Codice
        ' An empty code skips ReadTable, leaving a blank object that can be filled and saved later
        ' with Salva.
        If Me._Codice <> "" Then
            Me.ReadTable()
        End If

    End Sub
#End Region


#Region "METODI PRIVATI DI LETTURA"
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "TA_COD", Me._Codice, "", 3, "Codice" + vbNewLine + "Il codice identifica in modo univoco una registrazione" + vbNewLine + "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice")
        ' The key is copied into WindowGestione_PKey on every key pass, whatever TIPO is.
        Me.WindowGestione_PKey = Me._Codice

    End Sub

    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        Me.TrattaCampi(TIPO, Me.ListFields, "TA_DESCRI", Me.Descrizione, "", 30, "Descrizione" + vbNewLine + "La descrizione indicata può comparire sulla stampa dei documenti")

        ' One help text is shared by the three ordinary-depreciation fields, then reassigned for
        ' the anticipated set.
        Dim MSG As String = "Percentuale, Conto e Conto del fondo da utilizzare per le scrittura di ammortamento ordinario"
        Me.TrattaCampi(TIPO, Me.ListFields, "TA_PERC_AO", Me.PercAO, 0, 10, "% Amm.Ord." + vbNewLine + MSG)
        Me.TrattaCampi(TIPO, Me.ListFields, "TA_CONTO_AO", Me.ContoAO, "", 9, "Conto Amm.Ord." + vbNewLine + MSG)
        Me.TrattaCampi(TIPO, Me.ListFields, "TA_FONDO_AO", Me.FondoAO, "", 9, "Fondo Amm.Ord." + vbNewLine + MSG)

        MSG = "Percentuale, Conto e Conto del fondo da utilizzare per le scrittura di ammortamento anticipato"
        Me.TrattaCampi(TIPO, Me.ListFields, "TA_PERC_AA", Me.PercAA, 0, 10, "% Amm.Ant." + vbNewLine + MSG)
        Me.TrattaCampi(TIPO, Me.ListFields, "TA_CONTO_AA", Me.ContoAA, "", 9, "Conto Amm.Ant." + vbNewLine + MSG)
        Me.TrattaCampi(TIPO, Me.ListFields, "TA_FONDO_AA", Me.FondoAA, "", 9, "Fondo Amm.Ant." + vbNewLine + MSG)
    End Sub
#End Region

#Region "METODI PUR DI ELIMINAZIONE"
    Public Function Elimina(ByVal CodInput As String, _
                            Optional ByVal DeleteDetails As Boolean = True, _
                            Optional ByVal LabelValidate As Object = Nothing, _
                            Optional ByVal NoVerify As Boolean = True) As Integer

        ' Elimina_Start runs before the key is replaced. The result is whatever Elimina_Stop
        ' returns for the last recorded error.
        MyBase.Elimina_Start(Labelvalidate)
        Me._Codice = CodInput

        If DeleteDetails = True Then

        End If

        Return MyBase.Elimina_Stop(Me.DBCLASS_ULTERR)

    End Function
#End Region

#Region "METODO PUR DI SALVATAGGIO"
    Public Function Salva(Optional ByVal NoVerify As Boolean = True, _
                          Optional ByVal DBM As ClsB_Base.DBMaster = Nothing, _
                          Optional ByVal LabelValidate As Object = Nothing, _
                          Optional ByVal CodInput As String = "") As Integer

        ' An empty CodInput keeps the key set by the constructor, so Salva() saves the current row
        ' again while a non-empty code saves it under that code.
        If CodInput <> "" Then
            Me._Codice = CodInput
        End If

        MyBase.Salva_Start(NoVerify, DBM, LabelValidate)

        Return MyBase.Salva_Stop(Me.DBCLASS_ULTERR)

    End Function
#End Region

#Region "METODI PRIVATI DI SALVATAGGIO"
    Protected Overrides Function Salva_ValidaClasse() As Integer

        ' Resetting the flag and the message first means only problems found in this call decide
        ' the result.
        Me.ValidateOnError = False
        Me.ValidateError = ""

        ' Only the ordinary-depreciation account and fund are required, and the percentages and
        ' anticipated fields pass unchecked. There is no early return, so if both are blank, two
        ' messages are recorded.
        If Me.ContoAO = "" Then
            Me.ErroreValidazione("Conto Ammortamento Ordinario mancante", "")
        End If

        If Me.FondoAO = "" Then
            Me.ErroreValidazione("Fondo Ammortamento Ordinario mancante", "")
        End If

        'Se non è andato tutto bene sollevo errore
        If Me.ValidateOnError = True Then
            ' Any flagged check gives ErrInt.NoValidate. With none flagged, the result is 0.
            Return ErrInt.NoValidate
        Else
            Return 0
        End If
    End Function


    ''' <summary>
    ''' An empty key yields ErrInt.DbCommandFailed. With a key the function ends without a Return,
    ''' so VB yields the Integer default 0.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        If Me._Codice = "" Then
            Return ErrInt.DbCommandFailed
        End If
    End Function

#End Region

End Class
