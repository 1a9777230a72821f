#If BUILD_LORMETO_LIGHT = 0 Then
Imports ClsB_Base
Imports System.ServiceModel

Partial Public Class OrdineClienti
    Inherits Documenti


#Region "WWW"

#Region "WWW Privato"
    ''' <summary>
    ''' Builds a text table of order headers from the caller's WHERE clause and can merge in
    ''' e-commerce orders not yet imported. Errors in the main query or in building the text are
    ''' rethrown. Errors during the merge are ignored, and the rows read so far are still returned.
    ''' </summary>
    Public Function WWW_OrdiniCliente(ByVal cWhereIn As String, ByVal AncheECommerce As Boolean) As String
        Dim cReturn As String = ""
        Try

            Dim cSelect As String
            cSelect = ""

            cSelect = "SELECT TO_NUMERO, TO_DATAORD, TO_TIPO_ES, TO_NUMERO_ES, TO_CLIFAT, AN_ANAG.AN_RAGSOC, TO_VSRIF, TO_STATO, TO_EVASO, TO_DATACONS" &
                        " FROM " & Me.Table
            ' The inner join drops any header whose billing customer has no AN_ANAG row.
            cSelect += " INNER JOIN AN_ANAG ON OR_TESTATA.TO_CLIFAT = AN_ANAG.AN_COD "
            Dim cWhere As String = cWhereIn
            ' Replace changes every "WHERE" in the clause. If cWhereIn has no "WHERE", the
            ' order-type filter is never added.
            cWhere = cWhere.Replace("WHERE", "WHERE TO_TIPO = " &
                     CSQL(Gea.GetGBL_TIPOORDINE_ORDINE(), ConvSQL.Stringa, False) & " AND ")
            Dim cQuery As String = cSelect & cWhere


            Dim Db As New DBMaster(Nothing, Nothing, cQuery, False, Nothing, True)
            Dim ds As DataSet

            ds = Db.DS

            Try

                'Recupera anche gli ordini in E-Commerce
                If AncheECommerce Then

                    '------------------------------------------
                    'ORDINI ACQUISITI VIA PROGRAMMA
                    Dim MemOrdini As New Collection
                    Global.ClsB_Base.Global.ClearCollection(MemOrdini)
                    ' Imported e-commerce orders store "EC" followed by their e-commerce number in
                    ' TO_VSRIF. The text after the prefix becomes the lookup key.
                    For Each rDrTestata As DataRow In ds.Tables(0).Rows
                        Dim cITO_VSRIF As String = Conv(rDrTestata.Item("TO_VSRIF"), VariantType.String, "")
                        If Mid(cITO_VSRIF, 1, 2) = "EC" Then
                            Dim cITO_VSRIF2 As String = Mid(cITO_VSRIF, 3)
                            ' The reference is both the value and the key. A repeated reference
                            ' makes Add throw, which skips the rest of the merge.
                            MemOrdini.Add(cITO_VSRIF2, cITO_VSRIF2)
                        End If
                    Next

                    '------------------------------------------
                    'ORDINI IN ECOMMERCE
                    Dim cSQL As String = ""
                    cSQL = "SELECT TO_NUMERO, TO_DATAORD, TO_TIPO, TO_CLIFAT, TO_RAGSOC, TO_STATO, TO_EVASO" &
                            " FROM WWW_TECOMM "

                    ' The e-commerce query reuses the original clause, without the order-type
                    ' filter. Its agent and sub-agent conditions are turned into conditions on
                    ' TO_CLIFAT.
                    cWhereIn = cWhereIn.Replace("TO_AGENTE", "TO_CLIFAT")
                    cWhereIn = cWhereIn.Replace("TO_SUBAGENTE", "TO_CLIFAT")
                    Dim cQuerySQL As String = cSQL & cWhereIn

                    Debug.Print(cQuerySQL)

                    Dim RdrSQL As New Global.ClsB_Base.DBReader(Nothing, Nothing, cQuerySQL, False, Nothing, True)
                    Do While RdrSQL.Read
                        Dim iNUMERO As Long = Conv(RdrSQL.FieldValue("TO_NUMERO"), VariantType.Long, "")
                        Dim bAlreadyIn As Boolean = False
                        Try
                            ' Collection.Item throws when the key is missing, so bAlreadyIn
                            ' becomes True only for an order already imported. The key is built
                            ' with ConvNSConZero at width 8, the same form written into TO_VSRIF
                            ' below.
                            Dim cX As String = MemOrdini.Item(ConvNSConZero(Conv(iNUMERO, VariantType.Long, ""), 8))
                            bAlreadyIn = True
                        Catch ex As Exception
                        End Try
                        If bAlreadyIn = False Then
                            Try
                                Dim myNewRow As DataRow
                                myNewRow = ds.Tables(0).NewRow
                                ' Merged rows get 0 as both internal and external number. The
                                ' e-commerce number is kept only in TO_VSRIF, with the "EC"
                                ' prefix.
                                myNewRow.Item("TO_NUMERO") = 0
                                myNewRow.Item("TO_DATAORD") = Conv(RdrSQL.FieldValue("TO_DATAORD"), VariantType.Date, "")
                                myNewRow.Item("TO_TIPO_ES") = ""
                                myNewRow.Item("TO_NUMERO_ES") = 0
                                myNewRow.Item("TO_CLIFAT") = Conv(RdrSQL.FieldValue("TO_CLIFAT"), VariantType.String, "")
                                myNewRow.Item("AN_RAGSOC") = Conv(RdrSQL.FieldValue("TO_RAGSOC"), VariantType.String, "")
                                myNewRow.Item("TO_VSRIF") = "EC" & ConvNSConZero(CLng(Conv(RdrSQL.FieldValue("TO_NUMERO"), VariantType.Long, "")), 8)
                                ' An empty e-commerce state is shown as "IN ACCETTAZIONE".
                                If Conv(RdrSQL.FieldValue("TO_STATO"), VariantType.String, "") = "" Then
                                    myNewRow.Item("TO_STATO") = "IN ACCETTAZIONE"
                                Else
                                    myNewRow.Item("TO_STATO") = Conv(RdrSQL.FieldValue("TO_STATO"), VariantType.String, "")
                                End If
                                myNewRow.Item("TO_EVASO") = False
                                ' A row that fails to build is skipped alone, and the loop goes on
                                ' with the next e-commerce order.
                                ds.Tables(0).Rows.Add(myNewRow)
                            Catch ex As Exception
                            End Try
                        End If
                    Loop
                    RdrSQL.Close()
                    RdrSQL = Nothing

                End If

            Catch ex As Exception

            End Try


            MyBase.LoadListFields(False)
            Dim cTabFields As Collection = MyBase.LoadGrid_DataSetString_GetHeader(ds)
            ' The header entry keyed TO_CLIFAT is replaced so the column reads "Codice". AN_RAGSOC
            ' is added with the heading "Cliente".
            cTabFields.Remove("TO_CLIFAT")
            cTabFields.Add("Codice", "TO_CLIFAT")
            cTabFields.Add("Cliente", "AN_RAGSOC")
            cReturn = ConvDataSetToString(ds, cTabFields, "")


            Db.Close()
            Db = Nothing

        Catch ex As Exception
            Throw
        End Try
        Return cReturn
    End Function

#End Region

#End Region

End Class
#End If
