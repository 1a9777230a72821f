Imports ClsB_Base.DBFunct

''' <summary>
''' Stock committed (MM_IMPEGNATO) by a document: Tipo "P" and Numero of a production plan.
''' Each row commits a component (Art/Var, quantity, warehouse) to the product it goes into;
''' Maga.GetImpegnato_GEAQTA sums these rows per article.
''' </summary>
Public Class Impegnato

    Private _Tipo As String
    Private _Numero As Long

    Public Sub New(ByVal Tipo As String, ByVal Numero As Long, Optional ByVal ClsFather As ClsB_Base.DBClass = Nothing)
        _Tipo = Tipo
        _Numero = Numero
    End Sub

    ''' <summary>Removes every row of the document; 0 when done.</summary>
    Public Function Elimina_Impegnato(ByVal Tipo As String, ByVal Numero As Long) As Integer
        Return Esegui("DELETE FROM MM_IMPEGNATO WHERE MM_TIPO = @P0 AND MM_NUMERO = @P1", Tipo, Numero)
    End Function

    ''' <summary>Commits Qta of Art/Var in Magaz for the product ArtPadre/VarPadre (QtaPadre); 0 when done.</summary>
    Public Function InserisciRiga(ByVal Data As Date, ByVal Magaz As String, ByVal Art As String, ByVal Var As String, ByVal Qta As GEA_Quantita,
                                  ByVal ArtPadre As String, ByVal VarPadre As String, ByVal QtaPadre As GEA_Quantita, ByVal RifOrd As Long) As Integer
        Return Esegui("INSERT INTO MM_IMPEGNATO (MM_TIPO, MM_NUMERO, MM_DATA, MM_MAGAZ, MM_CODART, MM_VAR, MM_QTA, MM_QTA_TC, MM_CODART_PADRE, MM_VAR_PADRE, MM_QTA_PADRE, MM_RIFORD) " &
                      "VALUES (@P0, @P1, @P2, @P3, @P4, @P5, @P6, @P7, @P8, @P9, @P10, @P11)",
                      _Tipo, _Numero, Data, Magaz, Art, ClsB_Base.Global.Conv(Var, VariantType.String, ""), Qta.Qta, ClsB_Base.Global.Conv(Qta.Qta_TC, VariantType.String, ""),
                      ArtPadre, ClsB_Base.Global.Conv(VarPadre, VariantType.String, ""), QtaPadre.Qta, RifOrd)
    End Function

    Private Function Esegui(ByVal SQL As String, ByVal ParamArray Valori() As Object) As Integer
        Dim CMD As Object = Nothing
        Try
            CMD = ApriCommand(SQL)
            If CMD Is Nothing Then Return 1
            If TypeOf CMD Is System.Data.OleDb.OleDbCommand OrElse TypeOf CMD Is System.Data.Odbc.OdbcCommand Then
                CMD.CommandText = System.Text.RegularExpressions.Regex.Replace(SQL, "@P\d+", "?")
            End If
            For I As Integer = 0 To Valori.Length - 1
                Dim P As Object = CMD.CreateParameter()
                P.ParameterName = "@P" & I
                P.Value = Valori(I)
                CMD.Parameters.Add(P)
            Next
            CMD.ExecuteNonQuery()
            Return 0
        Catch ex As Exception
            ClsB_Base.Global.ErroreGestito("Impegnato", "Esegui", 99, ex.Message)
            Return 1
        Finally
            If CMD IsNot Nothing Then ChiudiConnection(CMD.Connection)
        End Try
    End Function

End Class
