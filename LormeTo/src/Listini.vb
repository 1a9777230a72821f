' Loads, saves and looks up two threshold lists: prices by quantity and commissions by discount.
' The price list is keyed by article, variant and currency, and the commission list by article and
' variant. Each list class fills a Collection of rows in its constructor, ordered by threshold.
' Its Salva wipes and rewrites the rows for its key from that collection, and its lookups choose
' the entry with the largest threshold not above the given value. Listino_ProvvAgente_XSconto is a
' DBClass record whose key and field columns are declared through TrattaCampi overrides, and its
' GetProvvigione queries the table for the most specific matching row. Two key structures supply
' blank default keys.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.Errori
Imports ClsB_Base.DBFunct
Imports ClsB_Base.Controlli

Public Class Listino_PrezziXQta
    Public CodArt As String = ""
    Public Var As String = ""
    Public Valuta As String = ""
    ''' <summary>
    ''' Shared scratch value: the constructor, Salva and GetPrezzo all overwrite it, so after any of
    ''' them it holds the last entry visited, not a selected one.
    ''' </summary>
    Public ePrezzo As Listino_PrezziXQta_Struct
    ''' <summary>
    ''' Each entry is stored under its quantity as the Collection key, so two loaded rows with the
    ''' same LS_DAQTA make Add throw; the Finally still closes the reader.
    ''' </summary>
    Public cPrezzi As New Collection

    Public Sub New(ByVal iCodArt As String, ByVal iVar As String, ByVal iValuta As String)
        CodArt = iCodArt
        Var = iVar
        Valuta = iValuta

        cPrezzi.Clear()
        Dim cmdSQL As String = "SELECT * FROM LS_LIST_PRZXQTA "
        cmdSQL &= ClausolaWhere()
        cmdSQL &= " ORDER BY LS_DAQTA "
        Dim rec As New DBReader

        ' The key fields must be set before this point, because ClausolaWhere reads them to build
        ' the query.
        rec.Open("", , cmdSQL)

        Try
        Do While rec.Read()
            ePrezzo.Qta = Conv(rec.FieldValue("LS_DAQTA"), VariantType.Single)
            ePrezzo.Prezzo.Prezzo = Conv(rec.FieldValue("LS_PREZZO"), VariantType.Double)
            ePrezzo.Prezzo.Sc1 = Conv(rec.FieldValue("LS_SC1"), VariantType.Single)
            ePrezzo.Prezzo.Sc2 = Conv(rec.FieldValue("LS_SC2"), VariantType.Single)
            ePrezzo.Prezzo.Sc3 = Conv(rec.FieldValue("LS_SC3"), VariantType.Single)
            cPrezzi.Add(ePrezzo, ePrezzo.Qta)
        Loop
        Finally
        rec.Close()
        End Try
        rec = Nothing
    End Sub

    Public Function Salva() As Long
        Dim myErr As Long = 0
        Dim cmdSQL As String
        Try
            ' The whole list for this key is deleted and then rewritten from cPrezzi, so an empty
            ' cPrezzi only deletes. A failed delete returns 214, and so does an exception raised by
            ' the delete, so no inserts run.
            cmdSQL = "DELETE FROM LS_LIST_PRZXQTA "
            cmdSQL &= ClausolaWhere()
            myErr = ExecuteSQL(cmdSQL)
            If myErr Then
                Return ErrInt.DbDeleteFailed
            End If
        Catch ex As Exception
            Return ErrInt.DbDeleteFailed
        End Try

        Dim myPrezzo As Listino_PrezziXQta_Struct
        ' Rows are inserted in collection order with no rollback, so a failed insert returns at
        ' once and leaves the earlier rows written and the later ones missing; exceptions from the
        ' inserts are not caught here.
        For Each myPrezzo In cPrezzi
            ePrezzo = myPrezzo

            cmdSQL = ""
            cmdSQL = "INSERT INTO LS_LIST_PRZXQTA (LS_CODART, LS_VAR, LS_VALUTA, LS_DAQTA, LS_PREZZO, LS_SC1, LS_SC2, LS_SC3) VALUES ("
            cmdSQL &= CSQL(CodArt) & ", "
            cmdSQL &= CSQL(Var) & ", "
            cmdSQL &= CSQL(Valuta) & ", "
            cmdSQL &= CSQL(ePrezzo.Qta) & ", "
            cmdSQL &= CSQL(ePrezzo.Prezzo.Prezzo) & ", "
            cmdSQL &= CSQL(ePrezzo.Prezzo.Sc1) & ", "
            cmdSQL &= CSQL(ePrezzo.Prezzo.Sc2) & ", "
            cmdSQL &= CSQL(ePrezzo.Prezzo.Sc3) & ") "

            myErr = ExecuteSQL(cmdSQL)
            If myErr Then
                Return ErrInt.DbInsertFailed
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Shared by the constructor and Salva so that loading and the delete before rewriting address
    ''' exactly the same rows; each value is quoted through CSQL.
    ''' </summary>
    Private Function ClausolaWhere() As String
        Dim cmdWhere As String = ""
        cmdWhere &= " WHERE LS_CODART = " & CSQL(CodArt)
        cmdWhere &= " AND LS_VAR = " & CSQL(Var)
        cmdWhere &= " AND LS_VALUTA = " & CSQL(Valuta)
        Return cmdWhere
    End Function

    ''' <summary>
    ''' Picks the price whose threshold is the largest one that is not above iQta. Thresholds 0, 10
    ''' and 50 with iQta 25 give the price of 10: 0 is skipped because 0 &gt; 0 fails, and 50 is
    ''' above 25. A threshold of 0 can never be chosen, so with iQta 5 the result is a new
    ''' GEA_Prezzi with Prezzo 0. An exception keeps whatever was chosen up to that point.
    ''' </summary>
    Public Function GetPrezzo(ByVal iQta As Single) As GEA_Prezzi
        GetPrezzo = New GEA_Prezzi
        GetPrezzo.Prezzo = 0
        Dim myQta As Single = 0
        Try
            Dim myPrezzo As Listino_PrezziXQta_Struct
            For Each myPrezzo In cPrezzi
                ePrezzo = myPrezzo
                If iQta >= Conv(ePrezzo.Qta, VariantType.Single) Then
                    If Conv(ePrezzo.Qta, VariantType.Single) > myQta Then
                        myQta = ePrezzo.Qta
                        GetPrezzo = ePrezzo.Prezzo
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
    End Function
End Class
''' <summary>
''' Same load, rewrite and threshold pattern as the price list, but keyed only by article and
''' variant, with the discount percentage as the threshold.
''' </summary>
Public Class Listino_ProvvXSconti
    Public CodArt As String = ""
    Public Var As String = ""
    Public ePrezzo As Listino_ProvvXSconti_Struct
    Public cPrezzi As New Collection

    Public Sub New(ByVal iCodArt As String, ByVal iVar As String)
        CodArt = iCodArt
        Var = iVar

        cPrezzi.Clear()
        Dim cmdSQL As String = "SELECT * FROM LS_LIST_PROVVIGIONIXSCONTO "
        cmdSQL &= ClausolaWhere()
        cmdSQL &= " ORDER BY LS_DASCONTO "
        Dim rec As New DBReader

        rec.Open("", , cmdSQL)

        Try
        Do While rec.Read()
            ePrezzo.Sconto = Conv(rec.FieldValue("LS_DASCONTO"), VariantType.Single)
            ePrezzo.ProvvAg = Conv(rec.FieldValue("LS_PROVVAG"), VariantType.Single)
            ePrezzo.ProvvSub = Conv(rec.FieldValue("LS_PROVVSUB"), VariantType.Single)
            ' The discount is the Collection key, so a duplicate LS_DASCONTO among the loaded rows
            ' throws here.
            cPrezzi.Add(ePrezzo, ePrezzo.Sconto)
        Loop
        Finally
        rec.Close()
        End Try
        rec = Nothing
    End Sub

    ''' <summary>
    ''' Deletes every row for this article and variant first, then inserts one row per entry; a
    ''' failed delete returns before any insert runs.
    ''' </summary>
    Public Function Salva() As Long
        Dim myErr As Long = 0
        Dim cmdSQL As String
        Try
            cmdSQL = "DELETE FROM LS_LIST_PROVVIGIONIXSCONTO "
            cmdSQL &= ClausolaWhere()
            myErr = ExecuteSQL(cmdSQL)
            If myErr Then
                Return ErrInt.DbDeleteFailed
            End If
        Catch ex As Exception
            Return ErrInt.DbDeleteFailed
        End Try

        Dim myPrezzo As Listino_ProvvXSconti_Struct
        For Each myPrezzo In cPrezzi
            ePrezzo = myPrezzo

            cmdSQL = ""
            cmdSQL = "INSERT INTO LS_LIST_PROVVIGIONIXSCONTO (LS_CODART, LS_VAR, LS_DASCONTO, LS_PROVVAG, LS_PROVVSUB) VALUES ("
            cmdSQL &= CSQL(CodArt) & ", "
            cmdSQL &= CSQL(Var) & ", "
            cmdSQL &= CSQL(ePrezzo.Sconto) & ", "
            cmdSQL &= CSQL(ePrezzo.ProvvAg) & ", "
            cmdSQL &= CSQL(ePrezzo.ProvvSub) & ") "

            myErr = ExecuteSQL(cmdSQL)
            If myErr Then
                Return ErrInt.DbInsertFailed
            End If
        Next
        Return 0
    End Function

    Private Function ClausolaWhere() As String
        Dim cmdWhere As String = ""
        cmdWhere &= " WHERE LS_CODART = " & CSQL(CodArt)
        cmdWhere &= " AND LS_VAR = " & CSQL(Var)
        Return cmdWhere
    End Function
    ''' <summary>
    ''' Agent commission for a total discount; -1 means no threshold matched.
    ''' </summary>
    Public Function GetProvvAg(ByVal iTotSconto As Single) As Single
        Return GetProvvigione(iTotSconto, False)
    End Function
    ''' <summary>
    ''' Sub-agent commission, chosen by the same threshold search as the agent value.
    ''' </summary>
    Public Function GetProvvSub(ByVal iTotSconto As Single) As Single
        Return GetProvvigione(iTotSconto, True)
    End Function
    ''' <summary>
    ''' Returns -1 unless some threshold above 0 is at or below iTotSconto. Thresholds 0, 5 and 10
    ''' with ProvvAg 3, 2 and 1 and iTotSconto 7 return 2 from the 5 row, or that row's ProvvSub
    ''' when IsSub is True. As in GetPrezzo, a 0 threshold is never selected.
    ''' </summary>
    Private Function GetProvvigione(ByVal iTotSconto As Single, ByVal IsSub As Boolean) As Single
        GetProvvigione = -1
        Dim mySconto As Single = 0
        Try
            Dim myPrezzo As Listino_ProvvXSconti_Struct
            For Each myPrezzo In cPrezzi
                ePrezzo = myPrezzo
                If iTotSconto >= Conv(ePrezzo.Sconto, VariantType.Single) Then
                    If Conv(ePrezzo.Sconto, VariantType.Single) > mySconto Then
                        mySconto = Conv(ePrezzo.Sconto, VariantType.Single)
                        GetProvvigione = Conv(ePrezzo.ProvvAg, VariantType.Single)
                        If IsSub = True Then GetProvvigione = Conv(ePrezzo.ProvvSub, VariantType.Single)
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
    End Function
End Class


''' <summary>
''' Key for TA_PROVV_AGENTE_XSCONTO. GetKeyDefaultValue builds a new key with blank strings and zero
''' discount and leaves the instance it is called on unchanged.
''' </summary>
Public Structure Listino_ProvvAgente_XSconto_Chiave
    Public CodAge As String
    Public Famiglia As String
    Public Categoria As String
    Public Pagam As String
    Public DaSconto As Single
    Public Function GetKeyDefaultValue() As Listino_ProvvAgente_XSconto_Chiave
        GetKeyDefaultValue.CodAge = ""
        GetKeyDefaultValue.Famiglia = ""
        GetKeyDefaultValue.Categoria = ""
        GetKeyDefaultValue.Pagam = ""
        GetKeyDefaultValue.DaSconto = 0
    End Function
End Structure
Public Class Listino_ProvvAgente_XSconto
    Inherits DBClass
#Region "Primary Key"
    Private _CodAge As String
    Private _Famiglia As String
    Private _Categoria As String
    Private _Pagam As String
    Private _DaSconto As Single
#End Region
#Region "Other Property"
    Public ProvvAg As Single
#End Region
    ''' <summary>
    ''' The key values pass through Conv before they are copied to the private key fields. ReadTable
    ''' runs only when an agent code is given, so a blank key leaves the object at the values set by
    ''' SetPropertiesDefault.
    ''' </summary>
    Public Sub New(Optional ByVal Key As Listino_ProvvAgente_XSconto_Chiave = Nothing)
        MyBase.SetPropertiesDefault()
        Table = "TA_PROVV_AGENTE_XSCONTO"
        Key.CodAge = Conv(Key.CodAge, VariantType.String)
        Key.Famiglia = Conv(Key.Famiglia, VariantType.String)
        Key.Categoria = Conv(Key.Categoria, VariantType.String)
        Key.Pagam = Conv(Key.Pagam, VariantType.String)
        Key.DaSconto = Conv(Key.DaSconto, VariantType.Single)
        _CodAge = Key.CodAge
        _Famiglia = Key.Famiglia
        _Categoria = Key.Categoria
        _Pagam = Key.Pagam
        _DaSconto = Key.DaSconto
        DescrizioneOggettoDBClass = "Provvigioni Agente x Sconto Codice " & _CodAge
        If Key.CodAge <> "" Then MyBase.ReadTable()
    End Sub
#Region "PrimaryKey"
    ''' <summary>
    ''' Maps the five private key fields to their columns in ListPrimaryKeys; an empty family,
    ''' category or payment code acts as a wildcard in GetProvvigione.
    ''' </summary>
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        TrattaCampi(TIPO, ListPrimaryKeys, "TA_AGENTE", _CodAge,, 5, "Cod.Agente/Subagente" & vbCrLf & "Agente a cui si applicano le condizioni")
        TrattaCampi(TIPO, ListPrimaryKeys, "TA_FAMIGLIA", _Famiglia,, 20, "Famiglia" & vbCrLf & "Se indicata applica le condizioni ai soli articoli della famiglia")
        TrattaCampi(TIPO, ListPrimaryKeys, "TA_CATEG", _Categoria,, 20, "Categoria" & vbCrLf & "Se indicata applica le condizioni ai soli articoli della categoria")
        TrattaCampi(TIPO, ListPrimaryKeys, "TA_PAGAM", _Pagam,, 3, "Cod.Pagamento" & vbCrLf & "Se indicato applica le condizioni solo su un determinato tipo di pagamento")
        TrattaCampi(TIPO, ListPrimaryKeys, "TA_DASCONTO", _DaSconto, 0, 11, "Da % Sconto" & vbCrLf & "Se indicato applica le condizioni solo se la percentuale di sconto è maggiore o uguale")
    End Sub
#End Region
#Region "Fields"
    ''' <summary>
    ''' ProvvAg is the only non-key column handled by the DBClass read and save cycle.
    ''' </summary>
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)
        TrattaCampi(TIPO, ListFields, "TA_PROVV", ProvvAg, 0, 11, "% Provvigione" & vbCrLf & "Percentuale di provvigione riconosciuta all'agente")
    End Sub
#End Region
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ValidateError = ""
        If ValidateOnError = True Then Return ErrInt.NoValidate

    End Function
    Public Function Elimina(Optional ByVal LabelValidate As Object = Nothing) As Integer
        Elimina_Start(LabelValidate)
        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function
    ''' <summary>
    ''' Searches the table directly from its parameters and ignores this instance's key. Empty
    ''' family, category and payment values match any input, and the descending order puts a
    ''' specific value ahead of a blank one, family before category before payment, then the highest
    ''' threshold. For example, with rows (blank family, from 0, 5%) and (family F1, from 10, 4%),
    ''' F1 at discount 12 gives 4, while discount 8 excludes the F1 row and gives 5.
    ''' </summary>
    Public Function GetProvvigione(ByVal iCodAge As String, ByVal iFamiglia As String, ByVal iCateg As String, ByVal iPagam As String, ByVal iSconto As Single) As Single
        Dim myProvvigione As Single = -1
        Dim cmdSQL As String = "SELECT * "
        cmdSQL &= " FROM TA_PROVV_AGENTE_XSCONTO "
        cmdSQL &= " WHERE TA_AGENTE = " & CSQL(iCodAge)
        cmdSQL &= " AND (TA_FAMIGLIA = " & CSQL(iFamiglia) & " OR TA_FAMIGLIA = " & CSQL("") & ") "
        cmdSQL &= " AND (TA_CATEG = " & CSQL(iCateg) & " OR TA_CATEG = " & CSQL("") & ") "
        cmdSQL &= " AND (TA_PAGAM = " & CSQL(iPagam) & " OR TA_PAGAM = " & CSQL("") & ") "
        cmdSQL &= " AND TA_DASCONTO <= " & CSQL(iSconto)
        cmdSQL &= " ORDER BY TA_AGENTE, TA_FAMIGLIA DESC, TA_CATEG DESC, TA_PAGAM DESC, TA_DASCONTO DESC"
        Dim rec As New DBReader(, , cmdSQL)
        ' Only the first row is read, which by the ordering is the most specific match; -1 stays
        ' when nothing matches.
        Do While rec.Read()
            myProvvigione = Conv(rec.FieldValue("TA_PROVV"), VariantType.Single)
            Exit Do
        Loop
        rec.Close()
        rec = Nothing
        Return myProvvigione
    End Function
End Class
''' <summary>
''' Key for a purchase lot by article, variant, customer or supplier, and lot; fields declared with
''' Dim in a Structure are public.
''' </summary>
Public Structure LottiAcquisto_Chiave
    Dim CodArt As String
    Dim Var As String
    Dim CliFor As String
    Dim Lotto As String
    Public Function GetKeyDefaultValue() As LottiAcquisto_Chiave
        GetKeyDefaultValue.CodArt = ""
        GetKeyDefaultValue.Var = ""
        GetKeyDefaultValue.CliFor = ""
        GetKeyDefaultValue.Lotto = ""
    End Function
End Structure
