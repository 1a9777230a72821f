' The size/colour grid is a WinForms window: under Mono it needs an X display (e.g. Xvfb, DISPLAY set).
Public Class GrigliaTC1Tests

    Private Shared ReadOnly Tag() As String = {"", "S", "M"}
    Private Shared ReadOnly Col() As String = {"", "Rosso", "Blu"}

    <Fact>
    Public Sub Closing_WritesTotalAndMatrixOfTheGrid()
        [Global].GBL_WQTA = 0 : [Global].GBL_WQTA_TC = ""
        Dim F As New GrigliaTC1
        F.SetTaglieColori(8, "1" & vbTab & "0" & vbTab & vbCrLf & "3" & vbTab & "4" & vbTab & vbCrLf, Tag, Col)
        F.Show()
        F.Close()
        ' The zero cell was shown blank and comes back as "0".
        Assert.Equal(8.0, CDbl([Global].GBL_WQTA))
        Assert.Equal("1" & vbTab & "0" & vbTab & vbCrLf & "3" & vbTab & "4" & vbTab & vbCrLf, [Global].GBL_WQTA_TC)
    End Sub

    <Fact>
    Public Sub ReadOnlyWindow_LeavesTotalsAlone()
        [Global].GBL_WQTA = 5 : [Global].GBL_WQTA_TC = "x"
        Dim F As New GrigliaTC1
        F.SetTaglieColori(8, "1" & vbTab & "7" & vbTab & vbCrLf, Tag, Col, "", True)
        F.Show()
        F.Close()
        Assert.Equal(5.0, CDbl([Global].GBL_WQTA))
        Assert.Equal("x", [Global].GBL_WQTA_TC)
    End Sub
End Class
