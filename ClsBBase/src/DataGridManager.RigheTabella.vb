' Counts and fetches rows of the DataSet table chosen by _DBM.TableIndex while skipping rows whose
' RowState is Deleted, so positions count only rows that are not deleted.
Partial Public Class DataGridManager
    Public Function RigheTabella() As Integer

        Dim TI As Integer = _DBM.TableIndex
        'PRENDE TUTTE LE RIGHE (TRANNE QUELLE ELIMINATE)
        Dim ROW_COUNT As Integer = 0
        Try
            ROW_COUNT = _DBM.DS.Tables(TI).Rows.Count
            ROW_COUNT = 0

            'MASTER
            Dim I As Integer
            For I = 0 To _DBM.DS.Tables(TI).Rows.Count - 1
                Select Case _DBM.DS.Tables(TI).Rows(I).RowState
                    Case DataRowState.Deleted
                        Continue For
                End Select
                ROW_COUNT = ROW_COUNT + 1
            Next
            Return ROW_COUNT
        Catch ex As Exception
            Return ROW_COUNT
        End Try
    End Function
    Public Function GetDataRow(ByVal ExistingRow As Integer) As DataRow
        Dim TI As Integer = _DBM.TableIndex
        Dim ROW_COUNT As Integer = 0
        Try
            ROW_COUNT = _DBM.DS.Tables(TI).Rows.Count
            ROW_COUNT = 0
            'MASTER
            Dim I As Integer
            For I = 0 To _DBM.DS.Tables(TI).Rows.Count - 1
                Select Case _DBM.DS.Tables(TI).Rows(I).RowState
                    Case DataRowState.Deleted
                        Continue For
                End Select
                ROW_COUNT = ROW_COUNT + 1
                ' ExistingRow is a 0-based position among rows that are not deleted. If rows 0 and
                ' 1 are deleted, ExistingRow 0 returns Rows(2); a position past the end returns
                ' Nothing.
                If ROW_COUNT - 1 = ExistingRow Then
                    Return _DBM.DS.Tables(TI).Rows(I)
                End If
            Next
        Catch
            Return Nothing
        End Try
        Return Nothing
    End Function
End Class
