''' <summary>
''' Reached by ClsB_Base.Reflection.GRAFICI_CaricaGrafico, once ZedGraph.dll is in the application
''' folder: the grid's table becomes a chart window.
''' </summary>
Public Class ClsGRAFICI

    Public Function GRAFICI_CaricaGrafico(ByVal Matrix As String(,), ByVal NonNumColumn As String()) As String
        Dim F As New DiagramsForm
        F.Matrix = Matrix
        F.NonNumColumn = NonNumColumn
        F.Show()
        Return ""
    End Function

End Class
