''' <summary>
''' Maps one row of table TA_CAUSALI_CBI, keyed by a private code, onto public fields for a
''' bank-movement reason code. The constructor configures the table and grid and reads the row only
''' when a code is given. TrattaListaChiavi and TrattaListaCampi bind the key and the fields to
''' their columns for the operation TIPO names. Salva and Elimina set the key and wrap the base
''' Start and Stop calls. Validation combines Normalizza with a lookup of the contra account through
''' Conti.
''' </summary>
Public Class CausaleCBI
    Inherits ClsB_Base.DBClass

#Region "DICHIARAZIONI PRIVATE"
    ''' <summary>
    ''' Row key. The constructor, Salva and Elimina write it, and TrattaListaChiavi reads it for the
    ''' key column.
    ''' </summary>
    Private _Codice As String
#End Region

#Region "DICHIARAZIONI PUBBLICHE"
    Public Descri As String
    Public CAUS_MOVCONT As String
    Public CAUS_CSV_RICONCILIAZIONE As String
    Public Controp As String
#End Region

#Region "COSTRUTTORE"
    Public Sub New(Optional ByVal CodInput As String = "")

        MyBase.SetPropertiesDefault()
        ' Grid settings apply only when GBL_TABE00_GESTWND is on, and the grid lists just code and
        ' description, ordered by code.
        If GBL_TABE00_GESTWND = True Then
            WindowGestione_DLL = "RentaRen.dll"
            WindowGestione_Nome = "TABE08CAUCBI_WPF"
            WindowGestione_SoloCampiInGriglia = New String() {"TA_COD", "TA_DESCRI"}
            WindowGestione_OrderByGriglia = "TA_COD"
        End If

        Me.Table = "TA_CAUSALI_CBI"
        Me._Codice = CodInput

        Me.DescrizioneOggettoDBClass = "Causale CBI Codice " + Me._Codice
        ' With an empty code no read happens, so the object starts blank for a new record.
        If Me._Codice <> "" Then
            Me.ReadTable()
        End If

    End Sub
#End Region


#Region "METODI PRIVATI DI LETTURA"
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "TA_COD", Me._Codice, "", 2, "Codice" + vbNewLine + "Il codice identifica in modo univoco una registrazione" + vbNewLine + "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice")
        ' The key is copied into WindowGestione_PKey on every key pass.
        Me.WindowGestione_PKey = Me._Codice
    End Sub

    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        Me.TrattaCampi(TIPO, Me.ListFields, "TA_DESCRI", Me.Descri, "", 70, "Descrizione" + vbNewLine + "Causale Movimento Bancario")

        ' Unlike the other fields, these two take the third argument from global getters instead
        ' of an empty string. Their help texts tie them to journal entries created by bank
        ' reconciliation.
        Me.TrattaCampi(TIPO, Me.ListFields, "TA_CAUS_MOVCONT", Me.CAUS_MOVCONT, GetGBL_CAUSCONT_GIROCONTO(), 2, "Causale Contabilità" + vbNewLine + "Codice Causale Contabile per scrittura movimento di prima nota da Riconciliazione Bancaria")
        Me.TrattaCampi(TIPO, Me.ListFields, "TA_CONTROP", Me.Controp, GetGBL_CONTOCASSA(), 9, "Contropartita" + vbNewLine + "Contropartita per scrittura movimento di prima nota da Riconciliazione Bancaria")

        ' The help text says this code is used when a CSV file lacks the CBI reason code.
        Me.TrattaCampi(TIPO, Me.ListFields, "TA_CAUS_CSV_RICONCILIAZIONE_BANCARIA", Me.CAUS_CSV_RICONCILIAZIONE, "", 10, "Causale File CSV" + vbNewLine + "Codice Causale presente su file CSV in caso di assenza della causale CBI")

    End Sub
#End Region

#Region "METODI PUR DI ELIMINAZIONE"
    Public Function Elimina(ByVal CodInput As String, _
                            Optional ByVal DeleteDetails As Boolean = True, _
                            Optional ByVal LabelValidate As Object = Nothing, _
                            Optional ByVal NoVerify As Boolean = True) As Integer

        ' The base start call comes before the key is set, and the result is what Elimina_Stop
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

        ' A blank CodInput leaves the constructor's key in place, and a non-empty one replaces it
        ' before Salva_Start.
        If CodInput <> "" Then
            Me._Codice = CodInput
        End If

        MyBase.Salva_Start(NoVerify, DBM, LabelValidate)

        Return MyBase.Salva_Stop(Me.DBCLASS_ULTERR)

    End Function
#End Region

#Region "METODI PRIVATI DI SALVATAGGIO"
    Protected Overrides Function Salva_ValidaClasse() As Integer

        ' The flag and the message are cleared first, so an earlier failed validation does not
        ' carry over.
        Me.ValidateOnError = False
        Me.ValidateError = ""

        Dim CodErr As String = ""
        ' Any message Normalizza builds is passed on as a validation error.
        If Me.Normalizza(CodErr) = False Then
            Me.ErroreValidazione(CodErr, "")
        End If

        ' Conv with an empty-string fallback lets a blank contra account pass. A filled one must
        ' exist as a Conti record or an error is recorded.
        If ClsB_Base.Global.Conv(Me.Controp, VariantType.String, "") <> "" Then
            Dim obj As New Conti(Me.Controp, Nothing, False, Nothing, Nothing)
            If obj.Exist = False Then
                Me.ErroreValidazione("Contopartita Inesistente", "")
            End If
        End If

        'Se non è andato tutto bene sollevo errore
        If Me.ValidateOnError = True Then
            ' ErrInt.NoValidate if any check flagged an error, otherwise 0.
            Return ErrInt.NoValidate
        Else
            Return 0
        End If
    End Function


    ''' <summary>
    ''' Returns True unless the Try block throws. In that case it appends a line to the by-reference
    ''' MsgErr and returns False, and Salva_ValidaClasse turns that text into a validation error.
    ''' </summary>
    Private Function Normalizza(Optional ByRef MsgErr As String = "", Optional VerIBAN As Boolean = False) As Boolean
        Dim RITORNO As Boolean = True


        Try


        Catch ex As Exception
            MsgErr += "Verifica Causale non superata" + vbNewLine
            RITORNO = False
        End Try

        Normalizza = RITORNO
    End Function
#End Region

End Class
