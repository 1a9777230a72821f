' Reads and writes single cells of the DataGridView in _DG. Reads default to the current cell and
' return an empty string when they fail, and writes without a value try a series of blank
' defaults.
Imports System.Windows.Forms
Partial Public Class DataGridManager
    'LET DATAGRID GET / SET VALUE FROM / TO DB
    Public Function GetCellValue(Optional ByVal Row As Integer = -1, Optional ByVal Col As Integer = -1) As String
        Try
            If Row = -1 Then
                Row = _DG.CurrentCell.RowIndex
            End If
            If Col = -1 Then
                Col = _DG.CurrentCell.ColumnIndex
            End If
            ' Any failure is caught and yields an empty string, whether from a bad index, no
            ' current cell, or a DBNull value that CStr cannot convert.
            Return CStr(_DG.Rows(Row).Cells(Col).Value)
        Catch EG As Exception
            Return ""
        End Try
    End Function
    Public Sub SetValueToCell(ByVal Row As Integer, ByVal Col As Integer, Optional ByVal Value As Object = Nothing)
        Dim DG As DataGridView = _DG
        If IsNothing(Value) Then
            Try
                ' With no value, the Conv result of the cell's current content is tried first.
                ' Only if that assignment throws is 0 tried, and then a 1900 date string; a final
                ' failure is ignored.
                DG.Rows(Row).Cells(Col).Value = Conv(DG.Rows(Row).Cells(Col).Value, VariantType.Empty, "")
            Catch ex As Exception
                Try
                    DG.Rows(Row).Cells(Col).Value = 0
                Catch ee As Exception

                    Try
                        DG.Rows(Row).Cells(Col).Value = "01/01/1900"
                    Catch EC As Exception
                    End Try
                End Try
            End Try
        Else
            DG.Rows(Row).Cells(Col).Value = Value
        End If
    End Sub
End Class
