''' <summary>
''' Maps one row of TA_TIPOCORRISPETTIVI, keyed by a two-character TA_COD, to a description, an
''' account and a progressive code. The constructor sets defaults and the table name. When
''' GBL_TABE00_GESTWND is set, it also sets the grid window settings, and it reads the row when
''' given a code. The column lists feed TrattaCampi, and Salva and Elimina set _Codice between the
''' base start/stop calls.
''' </summary>
Public Class TipoCorrispettivo
    Inherits ClsB_Base.DBClass


    'DATABASE
    Private _Codice As String
    Public Descri As String
    Public PrGest As String
    Public Conto As String

    Public Sub New(Optional ByVal CodInput As String = "")
        SetPropertiesDefault()

        If Not GBL_TABE00_GESTWND Then
            'LETTURA DA RPT_PARAMETERS
        Else
            'LETTURA DA APPLICATION SETTINGS
            WindowGestione_DLL = "RentaRen.dll"
            WindowGestione_Nome = "TABE08TC_WPF"
            ' The grid shows code, description, account and progressive code, ordered by code.
            WindowGestione_SoloCampiInGriglia = New String() {"TA_COD", "TA_DESCRI", "TA_CONTO", "TA_PROGRGEST"}
            WindowGestione_OrderByGriglia = "TA_COD"
        End If

        Me.Table = "TA_TIPOCORRISPETTIVI"

        _Codice = CodInput
        DescrizioneOggettoDBClass = "Tipo Corrispettivo Codice " & _Codice
        ' With an empty code no row is read and the fields keep their defaults.
        If _Codice <> "" Then
            Me.ReadTable()
        End If
    End Sub

    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)

        ' The key is limited to size 2 here.
        TrattaCampi(TIPO, Me.ListPrimaryKeys, "TA_COD", _Codice, "", 2, "Codice" & vbCrLf & "Il codice identifica in modo univoco una registrazione" & vbCrLf & "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice")

        ' Set after TrattaCampi so it reflects _Codice once that call returns.
        WindowGestione_PKey = _Codice
    End Sub

    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)

        'Revisione PI-3900 del 20220901
        TrattaCampi(TIPO, Me.ListFields, "TA_DESCRI", Descri, "", 30, "Descrizione" & vbCrLf & "La descrizione indicata può comparire sulla stampa dei documenti")
        ' New rows take their account from GetGBL_CONTOCORRISPETTIVI() and the progressive code
        ' "ZC", not empty strings.
        TrattaCampi(TIPO, Me.ListFields, "TA_CONTO", Conto, GetGBL_CONTOCORRISPETTIVI(), 9, "Conto" & vbCrLf & "Conto da movimentare")
        TrattaCampi(TIPO, Me.ListFields, "TA_PROGRGEST", PrGest, "ZC", 2, "Pr.Gest." & vbCrLf & "Codice tabella Progressivi Gestionali da utilizzare")
    End Sub

    'Revisione PI-2485 del 20170417
    Public Overloads Function Elimina(ByVal CodInput As String,
                        Optional ByVal DeleteDetails As Boolean = True,
                        Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NoVerify As Boolean = True) As Integer

        ' The key is assigned after Elimina_Start, and the result comes from Elimina_Stop.
        Elimina_Start(LabelValidate)

        _Codice = CodInput

        If DeleteDetails = True Then

        End If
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
End Class
