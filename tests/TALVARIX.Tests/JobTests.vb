''' <summary>
''' The handheld screens are reached through the add-in class the main menu loads from TALVARIX.DLL.
''' </summary>
Public Class JobTests

    <Fact>
    Public Sub AddIn_ListsItsCodes()
        Dim Menu() As ClsB_Base.Global.Global_AddInModule_Command = New Global.TALVARIX.TALVARIX().GetMenu_Wpf(Nothing)
        Assert.Equal(4, UBound(Menu))
        Assert.Equal({"PDA21", "PDA31", "PDA32", "PDA41"}, {Menu(1).Command, Menu(2).Command, Menu(3).Command, Menu(4).Command})
        Assert.Equal("Ricezione Merce", Menu(2).Description)
    End Sub

End Class
