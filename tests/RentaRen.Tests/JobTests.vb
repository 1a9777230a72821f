''' <summary>
''' One test per job of RentaRen (the code tables), on the MariaDB database erp_rentaren, through the
''' classes its windows and its add-in class call.
''' </summary>
Public Class JobTests

    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub AddIn_FillsTheComboOfTheCodeTableItsCallerNames()
        Gea.GBL_LISTE_ZONA = "Nord" & vbCrLf & "Sud"
        Dim CB As New FakeCombo
        Assert.Equal("", New Global.RentaRen.RentaRen().DoSomething("SetComboBoxTA_ZONA", CB, Nothing))
        Assert.Equal(3, CB.Items.Count)   ' the empty entry, then each zone
        Assert.Equal("Sud", CB.Items(2).Value)
    End Sub

    <Fact>
    Public Sub CodeTableEditor_SavesARowReadsItBackAndDeletesIt()
        ' as the code/description window (TABE08CD_WPF, TABE08PC_WPF) saves a new row
        Dim T As New TabellaCD("TA_PRCONT", "")
        T.Descri = "Protocollo"
        Assert.Equal(0, T.Salva(True, Nothing, Nothing, "01"))
        Assert.Equal("Protocollo", New TabellaCD("TA_PRCONT", "01").Descri)

        Call New TabellaCD("TA_PRCONT", "01").Elimina("01", True, Nothing, True)
        Assert.False(New TabellaCD("TA_PRCONT", "01").Exist)
    End Sub

    <Fact>
    Public Sub CbiCausal_IsRefusedWithAnUnknownCounterpartAndSavedWithAKnownOne()
        Dim C As New CausaleCBI("")
        C.Descri = "Bonifico" : C.Controp = "1501001"
        Assert.NotEqual(0, C.Salva(False, Nothing, Nothing, "48"))
        Assert.False(New CausaleCBI("48").Exist)

        Scalar("INSERT INTO PC_PIANOCONTI (PC_COD, PC_DESCR) VALUES ('1501001', 'Banca')")
        Assert.Equal(0, C.Salva(False, Nothing, Nothing, "48"))
        Assert.Equal("1501001", New CausaleCBI("48").Controp)
    End Sub

End Class

''' <summary>A combo box that takes the items a filler adds (the WPF one does not run on this runtime).</summary>
Public Class FakeCombo
    Public Items As New ArrayList
End Class
