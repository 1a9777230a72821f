''' <summary>
''' Maps one row of table TA_CAUSCONT, keyed by a private code, onto public fields for an accounting
''' reason code with three proposed accounts. The constructor sets the table and grid and loads the
''' row when a code is given. TrattaListaChiavi and TrattaListaCampi bind key and fields to their
''' columns for the operation TIPO names. Salva and Elimina set the key and wrap the base Start and
''' Stop calls. Validation runs Normalizza and then checks each filled account against Conti.
''' </summary>
Public Class CausaleContabilita
    Inherits ClsB_Base.DBClass

#Region "DICHIARAZIONI PRIVATE"
    ''' <summary>
    ''' Row key. The constructor, Salva and Elimina write it, and TrattaListaChiavi reads it.
    ''' </summary>
    Private _Codice As String
#End Region

#Region "DICHIARAZIONI PUBBLICHE"
    Public Descri As String
    ''' <summary>
    ''' Conto, Controp and ContoIVA are bound to the debit, credit and VAT account columns. Their
    ''' help text says they are only proposed during manual journal entry.
    ''' </summary>
    Public Conto As String
    Public Controp As String
    Public ContoIVA As String
#End Region


#Region "COSTRUTTORE"
    Public Sub New(Optional ByVal CodInput As String = "")

        MyBase.SetPropertiesDefault()
        ' Grid window settings are set only when GBL_TABE00_GESTWND is on. The grid shows code and
        ' description, ordered by code.
        If GBL_TABE00_GESTWND = True Then
            WindowGestione_DLL = "RentaRen.dll"
            WindowGestione_Nome = "TABE08CAUC_WPF"
            WindowGestione_SoloCampiInGriglia = New String() {"TA_COD", "TA_DESCRI"}
            WindowGestione_OrderByGriglia = "TA_COD"
        End If

        Me.Table = "TA_CAUSCONT"
        Me._Codice = CodInput

        Me.DescrizioneOggettoDBClass = "Causale Contabilità Codice " + Me._Codice
        ' An empty code skips ReadTable, so a new, unsaved record starts blank.
        If Me._Codice <> "" Then
            Me.ReadTable()
        End If

    End Sub
#End Region


#Region "METODI PRIVATI DI LETTURA"
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "TA_COD", Me._Codice, "", 2, "Codice" + vbNewLine + "Il codice identifica in modo univoco una registrazione" + vbNewLine + "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice")
        ' The key is copied into WindowGestione_PKey each time keys are handled.
        Me.WindowGestione_PKey = Me._Codice
    End Sub

    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        Me.TrattaCampi(TIPO, Me.ListFields, "TA_DESCRI", Me.Descri, "", 30, "Descrizione" + vbNewLine + "La descrizione indicata può comparire sulla stampa dei documenti")

        ' One help text serves all three account fields.
        Dim msg As String = "Conto proposto su una riga durante le scritture di Prima Nota" + vbNewLine + _
                                "Utilizzato solo nella funzione di registrazione manuale delle scritture e non usato in automatismi"

        Me.TrattaCampi(TIPO, Me.ListFields, "TA_CONTO", Me.Conto, "", 9, "Conto Dare" + vbNewLine + msg)
        Me.TrattaCampi(TIPO, Me.ListFields, "TA_CONTROP", Me.Controp, "", 9, "Conto Avere" + vbNewLine + msg)
        Me.TrattaCampi(TIPO, Me.ListFields, "TA_CONTOIVA", Me.ContoIVA, "", 9, "Conto IVA" + vbNewLine + msg)
    End Sub
#End Region

#Region "METODI PUR DI ELIMINAZIONE"
    Public Function Elimina(ByVal CodInput As String, _
                            Optional ByVal DeleteDetails As Boolean = True, _
                            Optional ByVal LabelValidate As Object = Nothing, _
                            Optional ByVal NoVerify As Boolean = True) As Integer

        ' Elimina_Start runs before the key is replaced, and the result comes from Elimina_Stop
        ' with the last recorded error.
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

        ' A blank CodInput keeps the existing key. For example, Salva() saves the loaded row
        ' again, while passing a code saves under that code.
        If CodInput <> "" Then
            Me._Codice = CodInput
        End If

        MyBase.Salva_Start(NoVerify, DBM, LabelValidate)

        Return MyBase.Salva_Stop(Me.DBCLASS_ULTERR)

    End Function
#End Region

#Region "METODI PRIVATI DI SALVATAGGIO"
    Protected Overrides Function Salva_ValidaClasse() As Integer

        ' Clearing the flag and the message first limits the outcome to errors found during this
        ' call.
        Me.ValidateOnError = False
        Me.ValidateError = ""

        Dim CodErr As String = ""
        ' Any message from Normalizza becomes a validation error.
        If Me.Normalizza(CodErr) = False Then
            Me.ErroreValidazione(CodErr, "")
        End If

        ' Each account is checked only when filled; Conv with an empty-string fallback lets a
        ' blank value pass. A filled account must exist as a Conti record.
        If ClsB_Base.Global.Conv(Me.Conto, VariantType.String, "") <> "" Then
            Dim obj1 As New Conti(Me.Conto, Nothing, False, Nothing, Nothing)
            If obj1.Exist = False Then
                Me.ErroreValidazione("Conto Dare Inesistente", "")
            End If
        End If

        ' The checks never return early, so a record with bad debit and credit accounts collects
        ' two messages.
        If ClsB_Base.Global.Conv(Me.Controp, VariantType.String, "") <> "" Then
            Dim obj1 As New Conti(Me.Controp, Nothing, False, Nothing, Nothing)
            If obj1.Exist = False Then
                Me.ErroreValidazione("Conto Avere Inesistente", "")
            End If
        End If

        ' The VAT account follows the same rule: a blank value passes and a filled one must exist.
        If ClsB_Base.Global.Conv(Me.ContoIVA, VariantType.String, "") <> "" Then
            Dim obj1 As New Conti(Me.ContoIVA, Nothing, False, Nothing, Nothing)
            If obj1.Exist = False Then
                Me.ErroreValidazione("Conto IVA Inesistente", "")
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
    ''' MsgErr and returns False for the caller to report.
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
