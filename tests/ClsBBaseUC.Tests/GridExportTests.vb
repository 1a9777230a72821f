' The grid export runs on a WinForms DataGridView: under Mono it needs an X display (e.g. Xvfb, DISPLAY set).
Public Class GridExportTests

    <Fact>
    Public Sub HtmlExport_EscapesMarkupInColumnHeader()
        Dim G As New System.Windows.Forms.DataGridView
        G.AllowUserToAddRows = False
        Dim M As New DataGridManager(G)
        G.Columns.Add("C1", "a<i>b")
        G.Rows.Add("x")
        Dim Html As String = M.ExportToHtml().ToString
        Assert.Contains("a&lt;i&gt;b", Html)
        Assert.DoesNotContain("a<i>b", Html)
    End Sub
End Class
