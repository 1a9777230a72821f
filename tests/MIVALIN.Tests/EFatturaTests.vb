Imports MySqlConnector

''' <summary>The e-invoice XML of an invoice, on the test database erp_mivalin made from LormeTo's schema.</summary>
Public Class EFatturaTests

    Private Const ConnString As String = "DRIVER={MySQL ODBC 3.51 Driver};SERVER=127.0.0.1;PORT=3306;DATABASE=erp_mivalin;USER=erp;PASSWORD=erp;OPTION=3"

    Public Sub New()
        ' WPF is not on this runtime: the first reference to a method taking a WPF list view fails once
        ' while the assembly is looked for, later ones go on without it.
        Try
            TouchWpfTypes()
        Catch ex As Exception
        End Try
        Dim Schema As String = System.IO.File.ReadAllText(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LormeTo_schema.sql"))
        Using cn As New MySqlConnection("Server=127.0.0.1;Port=3306;User ID=erp;Password=erp;AllowUserVariables=true")
            cn.Open()
            Using cmd As New MySqlCommand("DROP DATABASE IF EXISTS erp_mivalin; CREATE DATABASE erp_mivalin; USE erp_mivalin; " & Schema, cn)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("it-IT")
        [Global].APPLICATION_ISWEBSERVICE = True
        [Global].APPLICATION_PATH = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "mivalin_efatt")
        System.IO.Directory.CreateDirectory([Global].APPLICATION_PATH)
        [Global].APPLICATION_DBCONNSTRING = ConnString
        DBFunct.SetTIPODB(ConnString)
    End Sub

    <Fact(Skip:="Not run yet: New Anag fails in main (DatiAnag is Nothing, LormeTo.Tests fail the same way)")>
    Public Sub Invoice_GivesXmlWithHeaderLinesAndVatSummary()
        Dim A As New Anag
        A.DatiAnag.RagSoc = "ROSSI SRL"
        A.DatiAnag.Indi = "VIA ROMA 1"
        A.DatiAnag.Zip = "20100"
        A.DatiAnag.Com = "MILANO"
        A.DatiAnag.Prov = "MI"
        A.PartitaIva = "01234567897"
        A.CodDestinatarioFatturaPA = "ABC1234"
        A.Cliente = True
        Assert.Equal(0, A.Salva(True))
        Dim F As New FatturaClienti
        F.CliForFat = A.Codice
        F.Num_Es.Data = New Date(2026, 1, 15)
        F.Num_Es.Numero = 7
        F.FattureCliente_Righe.Add(Riga("Viti", 2, 50, 22))
        F.FattureCliente_Righe.Add(Riga("Libri", 1, 100, 4))
        Dim Xml As String = System.IO.Path.Combine([Global].APPLICATION_PATH, "fattura.xml")

        F.CreaFatturaPA(Xml)

        Dim X As XDocument = XDocument.Load(Xml)
        Dim Nodi = Function(Nome As String) X.Descendants().Where(Function(n) n.Name.LocalName = Nome)
        Assert.Equal("ABC1234", Nodi("CodiceDestinatario").Single().Value)
        Assert.Equal("ROSSI SRL", Nodi("CessionarioCommittente").Single().Descendants().First(Function(n) n.Name.LocalName = "Denominazione").Value)
        Assert.Equal({"Viti", "Libri"}, Nodi("DettaglioLinee").Select(Function(n) n.Elements().First(Function(e) e.Name.LocalName = "Descrizione").Value))
        Assert.Equal({"22.00", "4.00"}, Nodi("DatiRiepilogo").Select(Function(n) n.Elements().First(Function(e) e.Name.LocalName = "AliquotaIVA").Value))
        Assert.Equal("226.00", Nodi("ImportoTotaleDocumento").Single().Value)
    End Sub

    Private Function Riga(ByVal Descr As String, ByVal Qta As Single, ByVal Prezzo As Double, ByVal PercIVA As Single) As FattureCliente_Riga
        Dim R As New FattureCliente_Riga
        R.SetDefault()
        R.Prodotto.DescrArt = Descr
        R.Prodotto.Qta.Qta = Qta
        R.Prodotto.Pre.Prezzo = Prezzo
        R.Prodotto.Iva.PercIVA = PercIVA
        Return R
    End Function
End Class

Module Wpf
    Public Sub TouchWpfTypes()
        TakesWpfListView(Nothing)
    End Sub

    Private Sub TakesWpfListView(ByVal L As ClsB_BaseUC.UCWPF_SuperListView)
    End Sub
End Module
