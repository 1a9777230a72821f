''' <summary>Delivery notes, documents and bank lists of the part, on plain input, through the entities' own methods.</summary>
<Collection("erp_lormeto")>
Public Class DocumentAndBankListTests

    Public Sub New()
        TestDb.NewDatabase()
    End Sub

    <Fact>
    Public Sub SizeColourRules_LeaveTheBillOfAnotherArticleAlone()
        ' Saving the size/colour rules of ABC (children "ABC" padded to 10 + size + colour) with the 1044 option
        Gea.GBL_TAGLIECOLORI_COD1044 = True
        TestDb.Scalar("INSERT INTO MA_DISTINTA (MA_COD, MA_PROGR, MA_CODFIGLIO, MA_QTA) VALUES ('ABCD', 1, 'C1', 2)")
        Dim D As New Distinta_TC("ABC")
        Assert.Equal(0, D.Salva(True, Nothing, Nothing, "", True))
        Assert.Equal(1L, Convert.ToInt64(TestDb.Scalar("SELECT COUNT(*) FROM MA_DISTINTA WHERE MA_COD = 'ABCD'")))
    End Sub

    <Fact>
    Public Sub SepaDirectDebitFile_AmendmentFlagIsAnXmlBoolean()
        ' "Genera file SEPA" of one collection on an Italian account
        ClsB_Base.Global.APPLICATION_DBPATH = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Dim D As New DistintaCBI("RI")
        D.IBANMittente = "IT60X0542811101000000123456"
        D.AggiungiDisposizione(New Date(2026, 4, 30), 122, "IT02A0301503200000003517230", "", "EUR", "BANCA", "ROSSI SRL", "", "VIA ROMA 1", "",
                               "Rif.Doc.N. 12 del 02/03/2026", "01234567897", "C0001", "20100", "MILANO", "MI", "IT", "M12", New Date(2026, 1, 2))
        D.GeneraFileIncassiSEPA()
        Dim Xml As String = System.IO.File.ReadAllText(System.IO.Directory.GetFiles(System.IO.Path.Combine(ClsB_Base.Global.APPLICATION_DBPATH, "Export"), "SEPA_*")(0))
        Assert.Contains("<AmdmntInd>false</AmdmntInd>", Xml)
    End Sub

    <Fact>
    Public Sub Invoice_CentAddedOnALineStaysWhenALaterLineHasTheSameRate()
        ' Two lines of 10.00 at 22%, the first one with "+1 cent" on its VAT
        Dim F As New FatturaClienti
        For i As Integer = 1 To 2
            Dim R As New FattureCliente_Riga
            R.SetDefault()
            R.Prodotto.DescrArt = "Riga " & i
            R.Prodotto.Qta.Qta = 1
            R.Prodotto.Pre.Prezzo = 10
            R.Prodotto.Iva.PercIVA = 22
            R.Prodotto.TotaleIVA_Add1Cent = (i = 1)
            F.FattureCliente_Righe.Add(R)
        Next
        F.Valorizza()
        Assert.Equal(4.41, Math.Round(F.GetTotImpos(), 2))
    End Sub

    <Fact>
    Public Sub AgreedPayment_InstalmentTextIsNotRepeatedWhenWorkedOutAgain()
        ' Payment "as agreed with the customer" with one instalment given by hand; the invoice save works the schedule out twice
        Dim D As New DDTClienti
        D.Pagam = Gea.GBL_PAGAM_COMECONVENUTO
        D.Num_Es.Data = New Date(2026, 3, 2)
        Dim S As New Documenti_Scadenza
        S.ScadRata = New Date(2026, 4, 30)
        S.ImpRata = 122
        D.Documenti_Scadenze.Add(S)
        D.CaricaCollScadenze(0.1)
        D.CaricaCollScadenze(0)
        Assert.Equal(1, D.GetElencoScadenze().Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Length)
    End Sub

    <Fact>
    Public Sub BankAccount_RefusedSaveIsNotKeptInTheList()
        ' A bank account without its branch is refused; the accounts list reads the table, where nothing was written
        Dim C As New ContoCorrente("")
        C.CC.Banca = "Banca Test"
        C.CC.Abi = "3069" : C.CC.Cab = "9400" : C.CC.NumCC = "1234"
        Assert.Equal(3, C.Salva(False, Nothing, Nothing, "002"))
        Assert.Equal("", Gea.GetContoCorrente("002").CC.Banca)
    End Sub

    <Fact>
    Public Sub DespatchAdvice_LineFromAnOrderCarriesTheOrderLineId()
        ' "E-DDT Peppol" of a delivery note whose line comes from the customer's order PO-7
        TestDb.Scalar("INSERT INTO OR_TESTATA (TO_NUMERO, TO_TIPO, TO_VSRIF) VALUES (1, 'OR', 'PO-7')")
        Dim D As New DDTClienti
        D.Num_Es.Data = New Date(2026, 3, 2)
        Dim R As New DDTCliente_Riga
        R.SetDefault()
        R.Prodotto.DescrArt = "Carta A4"
        R.Prodotto.Qta.Qta = 4
        R.NumOrd = 1
        D.DDTCliente_Righe.Add(R)
        Dim Xml As String = System.IO.Path.GetTempFileName()
        D.Crea_E_DDT_Peppol(Xml)
        Assert.Matches("<cac:OrderLineReference>\s*<cbc:LineID>\S+</cbc:LineID>\s*<cac:OrderReference>\s*<cbc:ID>PO-7</cbc:ID>", System.IO.File.ReadAllText(Xml))
    End Sub

End Class
