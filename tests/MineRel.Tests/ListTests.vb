Imports MineRel

''' <summary>The lists and registers of MineRel's windows (ORDI41, FATT31, FORN31, MAGA68) on erp_minerel, through the classes they call.</summary>
Public Class ListTests

    ''' <summary>
    ''' Every test gets a new database with customer C1, supplier F1, and articles ART1 and ART2
    ''' with RFID codes R1 and R2 and specific weights 10 and 1.
    ''' </summary>
    Public Sub New()
        TestDb.NewDatabase()
        Scalar("INSERT INTO AN_ANAG (AN_COD, AN_RAGSOC) VALUES ('C1', 'Cliente Uno'), ('F1', 'Fornitore Uno')")
        Scalar("INSERT INTO MA_ANAG (MA_COD, MA_DESCRI, MA_CODRFID, MA_PESOSPECIFICO) VALUES ('ART1', 'Articolo uno', 'R1', 10), ('ART2', 'Articolo due', 'R2', 1)")
    End Sub

    <Fact>
    Public Sub Statistics_ThreeLevelCsvOfOrdersSalesAndPurchases()
        ' ORDI41, FATT31 and FORN31 "Statistiche a 3 livelli": one line per month, article and customer/supplier
        Scalar("INSERT INTO FA_TFAT (TF_NUMERO, TF_TIPO_ES, TF_NUMERO_ES, TF_DATAFAT_ES, TF_CLIFAT, TF_RAGSOC, TF_VALUTA, TF_IMPONVAL, TF_IMPONLIRE) VALUES (1, 'A', 5, '2024-03-10', 'C1', 'Cliente Uno', @p0, 1200, 1200)", Gea.GetGBL_EURO)
        Scalar("INSERT INTO FA_DFAT (DF_NUMERO, DF_PROGR, DF_ART, DF_DESCRART, DF_QTA, DF_PREZZO, DF_IMPORTORIGA) VALUES (1, 1, 'ART1', 'Articolo uno', 2, 600, 1200)")
        Scalar("INSERT INTO FF_TFAT (TF_NUMERO, TF_TIPO, TF_TIPO_ES, TF_NUMERO_ES, TF_DATAFAT_ES, TF_FORN, TF_VALUTA, TF_IMPONVAL, TF_IMPONLIRE) VALUES (1, 'FA', 'B', 9, '2024-04-01', 'F1', @p0, 420, 420)", Gea.GetGBL_EURO)
        Scalar("INSERT INTO FF_DFAT (DF_NUMERO, DF_PROGR, DF_ART, DF_QTA, DF_PREZZO, DF_IMPORTORIGA) VALUES (1, 1, 'ART2', 1, 420, 420)")
        ' A fixed file in the temp folder, deleted before each run so an old file cannot satisfy
        ' the checks.
        Dim Csv As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "minerel_stat.csv")
        System.IO.File.Delete(Csv)
        Assert.True(New FatturaClienti().Statistiche_3Livelli(Csv, #1/1/2024#, #12/31/2024#, "M2"))
        Dim Testo As String = System.IO.File.ReadAllText(Csv)
        ' The it-IT culture set by TestDb writes 2 as "2,00" and 1200 as "1.200,00"; sales lines
        ' read month, customer, article, quantity, amount.
        Assert.Contains("03 Marzo;C1;Cliente Uno;ART1;Articolo uno;2,00;1.200,00;", Testo)

        System.IO.File.Delete(Csv)
        Assert.True(New FatturaFornitore().Statistiche_3Livelli(Csv, #1/1/2024#, #12/31/2024#, "M2"))
        Testo = System.IO.File.ReadAllText(Csv)
        ' Purchases keep the same order: month, supplier, article, quantity, amount.
        Assert.Contains("04 Aprile;F1;Fornitore Uno;ART2;Articolo due;1,00;420,00;", Testo)

        ' ORDI41: two lines of ART1, one at 10% off
        Scalar("INSERT INTO OR_TESTATA (TO_NUMERO, TO_TIPO, TO_CLIFAT, TO_DATAORD) VALUES (1, 'OC', 'C1', '2024-03-10')")
        Scalar("INSERT INTO OR_DETTAGLIO (DO_NUMERO, DO_PROGR, DO_ART, DO_DESCRART, DO_QTA, DO_PREZZO, DO_SC1) VALUES (1, 1, 'ART1', 'Articolo uno', 3, 10, 10), (1, 2, 'ART1', 'Articolo uno', 1, 5, 0)")
        System.IO.File.Delete(Csv)
        Assert.True(New OrdineClienti().Statistiche_3Livelli(Csv, #1/1/2024#, #12/31/2024#, "M1"))
        Testo = System.IO.File.ReadAllText(Csv)
        ' month, article, customer: 3 x 10 less 10% + 1 x 5
        Assert.Contains("03 Marzo;ART1;Articolo uno;C1;Cliente Uno;4,00;32,00;", Testo)
    End Sub

    <Fact>
    Public Sub SalesRegister_WritesOneLinePerStoreAndArticle()
        ' MAGA68 "Registro Vendite": the CSV beside the print
        Scalar("INSERT INTO BO_TESTATA (TB_NUMERO, TB_DATABOL_ES, TB_CLIFAT, TB_RAGSOC, TB_CODSEDEOP) VALUES (1, '2024-03-10', 'C1', 'Cliente Uno', 'S1')")
        ' Two lines of ART1 on the same delivery note, 2 and 3 pieces, for store S1.
        Scalar("INSERT INTO BO_DETTAGLIO (DB_NUMERO, DB_PROGR, DB_CLI, DB_ART, DB_QTA) VALUES (1, 1, 'C1', 'ART1', 2), (1, 2, 'C1', 'ART1', 3)")
        Dim Csv As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "minerel_registro.csv")
        System.IO.File.Delete(Csv)
        Call New DDTClienti(0, False, Nothing, Nothing, Nothing, Nothing).RegistroVendite_SettoreTabacchi(Csv, "", "", #1/1/2024#, #12/31/2024#, "", "", "")
        Dim Righe() As String = System.IO.File.ReadAllLines(Csv)
        ' Two lines in all: the first comes before the data, the second merges both ART1 lines of
        ' store S1.
        Assert.Equal(2, Righe.Length)
        ' Quantity 2 + 3 = 5, specific weight 10, so 5 × 10 = 50; the customer is shown with its
        ' code and store, followed by the article's RFID code.
        Assert.StartsWith("Cliente Uno (C1S1);R1;Articolo uno;5;10;50;", Righe(1))
    End Sub

End Class
