''' <summary>The add-in class the program loads (JALNOREN.JALNOREN).</summary>
<Collection("erp_jalnoren")>
Public Class AddInTests

    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub AddIn_MenuHoldsTheCrmCommands()
        Dim M As ClsB_Base.Global.Global_AddInModule_Command() = New JALNOREN().GetMenu_Wpf(Nothing)
        ' The first menu entry is skipped and entries marked NotAllowed are dropped, leaving the
        ' CRM commands in menu order.
        Dim Codes = M.Skip(1).Where(Function(C) Not C.NotAllowed).Select(Function(C) C.Command).ToArray()
        Assert.Equal({"CRM00", "CRM34", "CRM31", "CRM32", "CRM33", "CRM41", "COMU11"}, Codes)
    End Sub

End Class
