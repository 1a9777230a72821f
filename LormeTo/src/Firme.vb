' Stores and reloads document signatures in table TA_FIRME, one row per table name, document
' number and signature type. In code a signature is a byte array, and in the TA_FIRME column it is
' hex text, converted with [Global] helpers in both directions. Save works as an upsert: it first
' reads for an existing row, then inserts or updates. LoadDocumenti fills the three caller arrays
' by type. Both methods return at once when bSALVAREFIRME is False, and both discard any
' exception, so callers never see failures.
Imports ClsB_Base

''' <summary>
''' CLASSE PER LA GESTIONE DELLA FIRME
''' </summary>
Public Class Firme

    ''' <summary>
    ''' Campo per altri utilizzi regole utente
    ''' </summary>
    Private bSALVAREFIRME As Boolean = True

    ''' <summary>
    ''' Carica le firme di un documeno
    ''' </summary>
    ''' <param name="iTABELLA">Tabella del documento (es TD_DocVendita)</param>
    ''' <param name="iNUMERO">Codice del documento</param>
    ''' <param name="SignBA_COMP">Firma Competente</param>
    ''' <param name="SignBA_COND">Firma Condente</param>
    ''' <param name="SignBA_DEST">Firma Destinatrio</param>
    Public Sub LoadDocumenti(ByVal iTABELLA As String, ByVal iNUMERO As Long, ByRef SignBA_COMP() As Byte, ByRef SignBA_COND() As Byte, ByRef SignBA_DEST() As Byte)
        ' No member of this class changes the flag, so it stays True unless this code is edited.
        If Not bSALVAREFIRME Then
            Exit Sub
        End If
        Try
            Dim sSQL As String
            Dim dtrFirme As DBReader
            Dim sTipo As String
            Dim sSignSTR As String
            Dim iSignBA() As Byte


            sSQL = "SELECT * FROM TA_FIRME "
            sSQL &= " WHERE TA_TABELLA = " & DBFunct.CSQL(iTABELLA, ConvSQL.Value)
            sSQL &= " AND TA_NUMERO = " & DBFunct.CSQL(iNUMERO, ConvSQL.Numeric)
            dtrFirme = New DBReader(Nothing, Nothing, sSQL, False, Nothing)
            Try
            ' Each row overwrites only the ByRef array for its type. Types other than COMP, COND
            ' and DEST are ignored. A type with no row leaves the caller's array as it was. If two
            ' rows share a type, the last one read wins.
            While dtrFirme.Read
                sTipo = CStr([Global].Conv(dtrFirme.FieldValue("TA_TIPO"), VariantType.String, ""))
                sSignSTR = CStr([Global].Conv(dtrFirme.FieldValue("TA_FIRMA"), VariantType.String, ""))
                ' Turns the stored hex text back into the signature bytes.
                iSignBA = [Global].ConvStringToByteArray_Hex(sSignSTR)
                If sTipo = "COMP" Then
                    SignBA_COMP = iSignBA
                ElseIf sTipo = "COND" Then
                    SignBA_COND = iSignBA
                ElseIf sTipo = "DEST" Then
                    SignBA_DEST = iSignBA
                End If
            End While
            Finally
                ' Closes the reader even if reading throws. The outer Catch then drops the error,
                ' so the caller keeps any arrays already assigned.
                dtrFirme.Close()
            End Try
            dtrFirme = Nothing
        Catch ex As Exception

        End Try
    End Sub
  
    ''' <summary>
    ''' Salva le firme di un documeno
    ''' </summary>
    ''' <param name="iTABELLA">Tabella del documento (es TD_DocVendita)</param>
    ''' <param name="iNUMERO">Codice del documento</param>
    ''' <param name="iTIPO">Tipo della Firma</param>
    ''' <param name="iFIRMA">Firma</param>
    Public Sub Save(ByVal iTABELLA As String, ByVal iNUMERO As Long, ByRef iTIPO As String, ByRef iFIRMA() As Byte)
        If Not bSALVAREFIRME Then
            Exit Sub
        End If
        Try
            Dim sSQL As String
            Dim dtrFirme As DBReader
            Dim sSignSTR As String
            Dim sWHERE As String
            Dim sSQL_DoUp As String
            ' Hex-encodes the bytes so they fit the text column that LoadDocumenti decodes.
            sSignSTR = [Global].ConvByteArrayToString_Hex(iFIRMA)

            sWHERE = ""
            ' The WHERE clause is built once and reused by both the SELECT and the UPDATE, so the
            ' update hits exactly the key that was checked.
            sWHERE &= " WHERE TA_TABELLA = " & DBFunct.CSQL((iTABELLA), ConvSQL.Value)
            sWHERE &= " AND TA_NUMERO = " & DBFunct.CSQL((iNUMERO), ConvSQL.Numeric)
            sWHERE &= " AND TA_TIPO = " & DBFunct.CSQL((iTIPO), ConvSQL.Value)
            sSQL = "SELECT * FROM TA_FIRME " & sWHERE
            dtrFirme = New DBReader(Nothing, Nothing, sSQL, False, Nothing)
            Try
            ' With no row for this table, number and type, a new row is inserted. Otherwise only
            ' TA_FIRMA is overwritten.
            If dtrFirme.Read = False Then
                sSQL = "INSERT INTO TA_FIRME (TA_TABELLA,  TA_NUMERO, TA_TIPO, TA_FIRMA) VALUES ("
                sSQL &= DBFunct.CSQL((iTABELLA), ConvSQL.Value) & ", "
                sSQL &= DBFunct.CSQL((iNUMERO), ConvSQL.Numeric) & ", "
                sSQL &= DBFunct.CSQL((iTIPO), ConvSQL.Value) & ", "
                sSQL &= DBFunct.CSQL((sSignSTR), ConvSQL.Value) & ") "
                DBFunct.ExecuteSQL(sSQL, Nothing, "Fallita Insert Firma ")
            Else
                sSQL_DoUp = ""
                sSQL_DoUp = "UPDATE TA_FIRME SET TA_FIRMA = " & DBFunct.CSQL((sSignSTR), ConvSQL.Value)
                sSQL_DoUp &= sWHERE
                DBFunct.ExecuteSQL(sSQL_DoUp, Nothing, "Fallita Update Firma")

            End If
            Finally
                dtrFirme.Close()
            End Try
            dtrFirme = Nothing
        Catch ex As Exception

        End Try
    End Sub

End Class
