' Prints the page heading for a list of sales or purchase invoices whose document and registration
' dates fall in different periods. Each call after the first starts a new page and bumps the
' shared page counter. It then writes five rows: company, date and page; a title with the register
' date range; a dashed rule; column captions; and another rule.
Imports System.Data.OleDb
Imports ClsB_Base
Imports LormeTo

Partial Public Class Contab_StampeElenchi
    Inherits DBClass


#Region "Dichiarazione Variabili per Funzioni di Stampa"
#End Region

#Region "Creazione Areee di Stampa Specifiche"

    Private Sub DifferenzeLIQIVA_xDataDoc_Stampa_Testata(ByRef Printer As Object, Optional ByVal IsForn As Boolean = False)
        '-- Stampa Documento 
        If StaFattIvaSosp_Pag > 0 Then Printer.AddAfterPage()
        ' The counter is tested before it is raised, so the first heading (counter 0) uses the
        ' current page; on the third call, 2 > 0 adds a page and "Pag. 3" prints.
        StaFattIvaSosp_Pag = StaFattIvaSosp_Pag + 1
        Dim RigaSTQNormale As String = "Azienda : " + [Global].GetCOMPANY_NAME() + " - Data : " + Conv(Now.Date, VariantType.Empty, "") + " - Pag. " + CStr(StaFattIvaSosp_Pag)
        Dim deposito As String = "Fatture Attive "
        If IsForn = True Then deposito = "Fatture Passive "
        deposito = deposito + "con periodo diverso su Date Documento/Registrazione - Reg.IVA " + Conv(StaFattIvaSosp_DaData, VariantType.String, "") + "-" + Conv(StaFattIvaSosp_AData, VariantType.String, "")
        Dim RigaSTQtavola As String = ""
        RigaSTQtavola = RigaSTQtavola + ConvSSFixedLength("Data Reg.", 10, False) + " "
        RigaSTQtavola = RigaSTQtavola + ConvSSFixedLength("Num. Fatt.", 10, False) + " "
        RigaSTQtavola = RigaSTQtavola + ConvSSFixedLength("Data Fatt.", 10, False) + " "
        RigaSTQtavola = RigaSTQtavola + ConvSSFixedLength("Cod.", 5, False) + " "
        ' Both captions are padded to 13 characters, so the later columns line up the same way for
        ' customers and suppliers.
        If IsForn = True Then
            RigaSTQtavola = RigaSTQtavola + ConvSSFixedLength("Fornitore", 13, False) + " "
        Else
            RigaSTQtavola = RigaSTQtavola + ConvSSFixedLength("Cliente", 13, False) + " "
        End If
        ' No space follows this caption; the next caption's leading blank separates the two.
        RigaSTQtavola = RigaSTQtavola + ConvSSFixedLength("Div", 3, False)

        RigaSTQtavola = RigaSTQtavola + ConvSSFixedLength(" Impon.Fattura", 14, False) + " "
        RigaSTQtavola = RigaSTQtavola + ConvSSFixedLength("   IVA Fattura", 14, False) + " "
        RigaSTQtavola = RigaSTQtavola + ConvSSFixedLength("   Tot.Fattura", 14, False) + " "
        RigaSTQtavola = RigaSTQtavola + ConvSSFixedLength("Tot.Impon(EUR)", 15, False) + " "
        RigaSTQtavola = RigaSTQtavola + ConvSSFixedLength(" Tot.IVA (EUR)", 15, False) + " "
        ' 132 blanks become dashes, giving a rule 132 characters wide.
        Dim RigaSTQtavolaunder As String = ConvSSFixedLength("", 132, False)
        RigaSTQtavolaunder = RigaSTQtavolaunder.Replace(" ", "-")
        '-- Intesta Colonne di Stampa 
        Printer.AddRow(RigaSTQNormale)
        Printer.AddRow(deposito)
        Printer.AddRow(RigaSTQtavolaunder)
        Printer.AddRow(RigaSTQtavola)
        Printer.AddRow(RigaSTQtavolaunder)
        ' Matches the five rows just added, so the caller's row count starts below the heading.
        StaFattIvaSosp_RIGA = 5
    End Sub

#End Region
    
End Class
