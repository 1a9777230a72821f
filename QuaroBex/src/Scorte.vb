' Maps one row of OR_SCORTE, keyed by order, customer, article, variant and customer-order number,
' and keeps the production quantity of the linked customer order in step with it. The constructor
' binds the table, takes the parent's transaction, applies defaults, stores the key and reads the
' row. TrattaListaChiavi and TrattaListaCampi describe the columns the DBClass base works with,
' and ComponiFromJoin adds the customer and article tables for the description columns. Salva and
' Elimina adjust the OrdineClienti named by NumIntCli around the base Start/Stop steps.
Imports ClsB_Base
Imports LormeTo
Imports System.Data.SqlClient
Imports GarroNor

Public Class Scorte
    Inherits DBClass

#Region "Propriet√†"
    ' Chiave primaria
    Private _Chiave As Scorte_Chiave

    ''' <summary>
    ''' Article description read from MA_DESCRI of the joined MA_ANAG table, empty by default.
    ''' </summary>
    Private DescCodArt   As String 'Codice esterno Articolo

    ''' <summary>
    ''' Customer name read from AN_RAGSOC of the joined AN_ANAG table, empty by default.
    ''' </summary>
    Private DescClifor As String

    Private _NumLis As Integer

#End Region ' Propriet√†

#Region "Campi Trasporto"
#End Region ' Campi Trasporto

#Region "Campi ClsB_Base"
    Public Qta As GEA_Quantita
    Public DataUltMod As Date

#End Region ' Campi

#Region "Codice di Gestione"
    ''' <summary>
    ''' The key is stored before ReadTable, because the key fields given by TrattaListaChiavi come
    ''' from _Chiave.
    ''' </summary>
    Public Sub New(ByVal Key As Scorte_Chiave, Optional ByVal ClsFather As DBClass = Nothing)

        'TABELLA
        Me.Table = "OR_SCORTE"

        'Imposto proprietÈ generiche
        If Not ClsFather Is Nothing Then
            Me.SetTransactionObject(ClsFather)
        End If

        DescrizioneOggettoDBClass = "Scorte"

        ' Imposto i valori di default
        Me.SetPropertiesDefault()

        ' MEMORIZZO CHIAVE
        _Chiave = Key

        Me.ReadTable()

    End Sub
#End Region ' Codice di gestione

#Region "Propriet√† Campi ClsB_Base"
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        ' Definizione di tutti i campi che costituiscono la chiave primaria


        Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "OR_NUMERO", _Chiave.NumInt, _Chiave.NumInt, , "Ordine")

        Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "OR_CLIDEST", _Chiave.CliFor, _Chiave.CliFor, 5, "Cod.Cliente")
        ' The last argument marks this as a description column from the joined AN_ANAG table, with
        ' an empty default; MA_DESCRI below follows the same pattern.
        Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "AN_RAGSOC", DescClifor, "", 20, "Cliente", "AN_ANAG", , True)

        Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "OR_ART", _Chiave.CodArt, _Chiave.CodArt, 18, "Codice Articolo")
        Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "MA_DESCRI", DescCodArt, "", 20, "Articolo", "MA_ANAG", , True)

        Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "OR_VAR", _Chiave.Var, _Chiave.Var)
        Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "OR_NUMORDCLI", _Chiave.NumIntCli, _Chiave.NumIntCli, , "Ordine Cliente")

    End Sub

    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)

        ' Defaults are quantity 0, an empty OR_QTA_TC part and the current time for the last
        ' change.
        Me.TrattaCampi(TIPO, Me.ListFields, "OR_QTA", Qta.Qta, 0, , "Quantità")
        Me.TrattaCampi(TIPO, Me.ListFields, "OR_QTA_TC", Qta.Qta_TC, "", , "?")
        Me.TrattaCampi(TIPO, Me.ListFields, "OR_DATAULT", Me.DataUltMod, Now)

    End Sub
#End Region ' Propriet√† dei Campi

#Region "ComponiFromJoin"
    Public Overrides Function ComponiFromJoin() As String
        Dim strFrom As String

        strFrom = Me.Table

        ' Each link table is chained onto the FROM text, joining customer by OR_CLIDEST and
        ' article by OR_ART, so the description columns can be read.
        strFrom = ComponiFromJoin_TestLinkTable_Master(strFrom, "AN_ANAG", Me.Table & ".OR_CLIDEST = AN_ANAG.AN_COD")
        strFrom = ComponiFromJoin_TestLinkTable_Master(strFrom, "MA_ANAG", Me.Table & ".OR_ART = MA_ANAG.MA_COD")

        strFrom = "FROM " & strFrom

        Return strFrom

    End Function
#End Region ' ComponiFromJoin

    Protected Overrides Function Salva_SettaProprietaClasse() As Integer

        DataUltMod = Now

    End Function

    Protected Overrides Function Salva_ValidaClasse() As Integer

        Me.ValidateOnError = False
        Me.ValidateError = ""

        ' Both checks run before the result is tested, and ValidateOnError is reset above so an
        ' earlier failure does not carry over.
        If Me._Chiave.CodArt = "" Then
            Me.ErroreValidazione("Codice Articolo mancante", "")
        End If

        If Me._Chiave.CliFor = "" Then
            Me.ErroreValidazione("Cliente mancante", "")
        End If

        If Me.ValidateOnError Then
            Salva_ValidaClasse = ClsB_Base.DBClass.SalvaValidateResult.ERROR

        Else

        End If

    End Function

    Function Elimina(Optional ByVal Key_NOTUSED As Object = Nothing, Optional ByVal NOT_USED As Object = Nothing, Optional ByVal LabelValidate As Object = Nothing) As Integer
        ' Before the row is deleted, its quantity is taken off the production of customer order
        ' NumIntCli, and that order is saved with Me passed as its parent.
        Dim myCls As New OrdineClienti(Me._Chiave.NumIntCli, True, Nothing, Me, Nothing, Nothing)

        myCls.Produzione_QtaDel(Me._Chiave.CodArt, "", Me.Qta)
        myCls.Salva(True, Nothing, Nothing, 0L, True)

        ' init della procedura
        Me.Elimina_Start(LabelValidate)

        ' messaggio Ko o ogk
        Return Me.Elimina_Stop(DBCLASS_ULTERR)

    End Function

    Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal Key_NOTUSED As Object = Nothing) As Integer

        ' An existing row is replaced rather than updated: a second Scorte on the same key reads
        ' the stored quantity, Elimina removes it from the order, and then the new quantity is
        ' restored. For example, with 10 stored and 15 new, the order loses 10 and then gains 15,
        ' a net change of +5.
        If Me.Exist Then
            Dim QtaNuova As GEA_Quantita = Me.Qta
            Me.Qta = New Scorte(Me._Chiave, Me).Qta
            Elimina()
            Me.Qta = QtaNuova
            ' If the delete step failed, saving stops and returns its error.
            If DBCLASS_ULTERR > 0 Then
                Return DBClassErrore(DBCLASS_ULTERR)
            End If
        End If


        ' init della procedura
        Me.Salva_Start(NoVerify, DBM, LabelValidate)

        ' The new quantity is added to the customer order's production, and that order is saved
        ' before Salva_Stop reports the outcome.
        Dim myCls As New OrdineClienti(Me._Chiave.NumIntCli, True, Nothing, Me, Nothing, Nothing)

        myCls.Produzione_QtaAdd(Me._Chiave.CodArt, "", Me.Qta)
        myCls.Salva(True, Nothing, Nothing, 0L, True)

        ' fine della procedura
        Return Me.Salva_Stop(DBCLASS_ULTERR)

    End Function
End Class
