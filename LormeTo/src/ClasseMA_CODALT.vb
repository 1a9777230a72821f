' Stores, in MA_CODALT, the code a customer or supplier uses for one of our own articles. Each row
' is keyed by the customer/supplier code and our article code. The constructor normalises the key
' and reads the row. TrattaCampi declares the key columns and the CodAlt field, ComponiFromJoin
' links AN_ANAG and MA_ANAG for the descriptions, and Elimina handles deletion.
Imports ClsB_Base.Global

''' <summary>
''' Both parts default to empty strings in GetKeyDefaultValue, which ignores the instance it is
''' called on.
''' </summary>
Public Structure CodiciArticoliClFor_Chiave
    Public CliFor As String
    Public CodArt As String

    Public Function GetKeyDefaultValue() As CodiciArticoliClFor_Chiave
        Dim k As CodiciArticoliClFor_Chiave

        k.CliFor = ""
        k.CodArt = ""

        GetKeyDefaultValue = k
    End Function
End Structure

Public Class CodiciArticoliClFor
    Inherits ClsB_Base.DBClass

    Private _Chiave As CodiciArticoliClFor_Chiave

    Public DescClifor As String
    ''' <summary>Descrizione dell'articolo</summary>
    Public DescCodArt As String
    ''' <summary>Codice Alternativa</summary>
    Public CodAlt As String


    ''' <summary>
    ''' Key is a ByVal structure, so the Conv calls change only this copy and never the caller's
    ''' key. _Chiave is assigned after them, so ReadTable sees the converted values.
    ''' </summary>
    Sub New(ByVal Key As CodiciArticoliClFor_Chiave, Optional ByVal ClsFather As ClsB_Base.DBClass = Nothing)
        If Not ClsFather Is Nothing Then
            SetTransactionObject(ClsFather)
        End If

        Table = "MA_CODALT"
        DescrizioneOggettoDBClass = "Codici Alternativi Clienti/Fornitori"

        SetPropertiesDefault()

        Key.CliFor = Conv(Key.CliFor, VariantType.String)
        Key.CodArt = Conv(Key.CodArt, VariantType.String)

        _Chiave = Key

        ReadTable()
    End Sub

    ''' <summary>
    ''' Here the descriptions AN_RAGSOC and MA_DESCRI are passed with ListPrimaryKeys next to the
    ''' key columns. Each one names the table that ComponiFromJoin links in.
    ''' </summary>
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        TrattaCampi(TIPO, ListPrimaryKeys, "MA_CLIFOR", _Chiave.CliFor, _Chiave.CliFor, 5, "Cod.Cliente/Fornitore", "", "", False, False, "")
        TrattaCampi(TIPO, ListPrimaryKeys, "AN_RAGSOC", DescClifor, "", 25, "Cliente/Fornitore", "AN_ANAG", "", True, False, "")
        TrattaCampi(TIPO, ListPrimaryKeys, "MA_CODBASE", _Chiave.CodArt, _Chiave.CodArt, 18, "Ns.Codice Articolo", "", "", False, False, "")
        TrattaCampi(TIPO, ListPrimaryKeys, "MA_DESCRI", DescCodArt, "", 25, "Articolo", "MA_ANAG", "", True, False, "")
    End Sub

    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        ' CodAlt is the only non-key column, with length 20, while our code MA_CODBASE has length
        ' 18.
        TrattaCampi(TIPO, ListFields, "MA_CODALT", CodAlt, "", 20, "Vs.Codice Articolo" & vbCrLf & _
                    "Vs.Codice Articolo usato dal Cliente/Fornitore", "", "", False, False, "")
    End Sub

    ''' <summary>
    ''' MA_CLIFOR links to AN_ANAG.AN_COD and MA_CODBASE to MA_ANAG.MA_COD, and the result is
    ''' prefixed with "FROM ".
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        Dim TabBody As String

        TabBody = Table

        TabBody = ComponiFromJoin_TestLinkTable_Master(TabBody, "AN_ANAG", Table & ".MA_CLIFOR = AN_ANAG.AN_COD")
        TabBody = ComponiFromJoin_TestLinkTable_Master(TabBody, "MA_ANAG", Table & ".MA_CODBASE = MA_ANAG.MA_COD")

        Return "FROM " & TabBody
    End Function

#Region "Salva e cancella"
    ''' <summary>
    ''' Empty, so it sets nothing before a save and returns 0.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
    End Function
    ''' <summary>
    ''' Nothing between clearing ValidateOnError and testing it can report an error, so blank key
    ''' parts are not rejected here.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ValidateError = ""

        If ValidateOnError Then

            Return ErrInt.NoValidate
        End If
        Return 0
    End Function


    ''' <summary>
    ''' Same delete sequence as for communications: Elimina_Start, then Elimina_Stop with
    ''' DBCLASS_ULTERR.
    ''' </summary>
    Function Elimina(Optional ByVal LabelValidate As Object = Nothing) As Integer
        Elimina_Start(LabelValidate)
        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function
#End Region

End Class
