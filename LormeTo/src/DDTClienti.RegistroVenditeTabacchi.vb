' Produces a tobacco-sector sales register: delivery-note detail rows are summed per customer,
' site and article over a date range, printed as a fixed-width report and also collected as
' semicolon-separated lines written to a file. Printer setup must succeed before any query runs.
' The class also adds a delivery to a calendar file, bulk-edits the lot of every row, and formats
' dates, numbers and amounts for the Peppol export.
Imports System.ServiceModel
Imports System.Web
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports ClsB_Base

Imports System.Drawing.Color

Partial Public Class DDTClienti
    Inherits Documenti

    'FASE 1. Tabella Dettaglio (HEADER+RIGHE di Dettaglio)

    Public Function RegistroVendite_SettoreTabacchi(NomeFile As String, DaCod As String, ACod As String, DaDataComp As Date, ADataComp As Date, SoloFamiglia As String, SoloCateg As String, SoloTipoArt As String) As Integer

        ' Printed quantities use two decimals, or zero when the company name contains the text
        ' "OVALE", case-insensitively.
        Dim PrintDecPrezzi As Integer = 2
        If InStr(UCase(COMPANY_NAME), "OVALE") > 0 Then
            PrintDecPrezzi = 0
        End If

        ' Holds the export lines; the header is always the first line, so the file is written even
        ' when no rows qualify.
        Dim DWH As New ArrayList

        '-----------------------------------------------------------------------------
        'GENERA FILE DEI DATI DA INVIARE
        '-----------------------------------------------------------------------------
        DWH.Add("Punto Vendita;Cod.Prodotto;Descrizione Prodotto;Num.Confezioni;Cap.Confezione (ml);Qta totale(ml)")

        Dim TotalWidth As Integer = 132
        Dim Titolo As String = "Saranno stampate le consegne a tutti i punti vendita dal " + Conv(DaDataComp, VariantType.String) + " al " + Conv(ADataComp, VariantType.String)
        ' Titolo is shown in the printer-setup prompt.
        Dim Stampante As Object = MyBase.Stampa_DbClassSetPrinter(Printer.TypePrint.Protrait, False, "", True, "ASK", Titolo, False)
        ' A cancelled or failed printer setup returns before any query, print or file output.
        If Stampante Is Nothing Then Return 0
        Stampante.PDoc.DocumentName = Traduci("Registro Vendite ", GlobalLanguage.Lng_I) + " " + Conv(DaDataComp, VariantType.String) + "-" + Conv(ADataComp, VariantType.String)
        ' The report columns are 35+15+35+3×13 = 124 characters, which fits within 132.
        Stampante.ChrPerRow = TotalWidth

        'Intestazione 
        Dim S As String = ""
        S = ""
        S += ConvSSFixedLength(Traduci("Punto Vendita", GlobalLanguage.Lng_I), 35)
        S += ConvSSFixedLength(Traduci("Cod.Prodotto", GlobalLanguage.Lng_I), 15)
        S += ConvSSFixedLength(Traduci("Descrizione Prodotto", GlobalLanguage.Lng_I), 35)
        S += ConvSSFixedLength(Traduci("  Num.Confez.", GlobalLanguage.Lng_I), 13, True)
        S += ConvSSFixedLength(Traduci(" Cap.Conf(ml)", GlobalLanguage.Lng_I), 13, True)
        S += ConvSSFixedLength(Traduci(" Qta tot.(ml)", GlobalLanguage.Lng_I), 13, True)
        Stampante.AddRow(S, Printer.TypeOfRow.BoldLine)

        Try
            Dim Wh As String = ""
            Dim WhArt As String = ""

            ' "0 = 0" keeps the clause valid whatever conditions are chained after it.
            Wh += "WHERE 0 = 0 AND "

            'Periodo dal - al
            Wh += " ( TB_DATABOL_ES BETWEEN " + CSQL(Conv(DaDataComp, VariantType.Date), ConvSQL.DATE, False)
            Wh += " AND " + CSQL(Conv(ADataComp, VariantType.Date), ConvSQL.DATE, False)
            Wh += " ) "

            'Codice Articolo Dal->Al
            Dim CDa As String = DaCod
            Dim CAl As String = ACod
            ' The lower bound is added when either code is given, and the upper bound only when
            ' ACod is set; only DaCod set means "from DaCod onwards".
            If CDa <> "" Or CAl <> "" Then
                WhArt += " AND DB_ART >= " + CSQL(Conv(CDa, VariantType.String), ConvSQL.STRING, False)
                If CAl <> "" Then WhArt += " AND DB_ART <= " + CSQL(Conv(CAl, VariantType.String), ConvSQL.STRING, False)
            End If

            '--------------------
            If SoloFamiglia <> "" Then
                Wh += " AND ( MA_FAMIGLIA = " + CSQL(Conv(SoloFamiglia, VariantType.String), ConvSQL.STRING, False) + " ) "
            End If
            If SoloCateg <> "" Then
                Wh += " AND ( MA_CATEG = " + CSQL(Conv(SoloCateg, VariantType.String), ConvSQL.STRING, False) + " ) "
            End If
            If SoloTipoArt <> "" Then
                Wh += " AND ( MA_TIPO = " + CSQL(Conv(SoloTipoArt, VariantType.String), ConvSQL.STRING, False) + " ) "
            End If


            ' Joins detail rows to their header on the document number and to the article master
            ' on the article code. The SELECT uses the literal BO_DETTAGLIO and BO_TESTATA names,
            ' so these tables must resolve to them.
            Dim JoinPrincipale As String = Table_Details_Righe
            JoinPrincipale = DBCreaJoin(JoinPrincipale, Table, Table_Details_Righe + ".DB_NUMERO = " + Table + ".TB_NUMERO")
            JoinPrincipale = DBCreaJoin(JoinPrincipale, "MA_ANAG", Table_Details_Righe + ".DB_ART = MA_ANAG.MA_COD")

            ' Sums DB_QTA per customer, operating site, company name and article, so each output
            ' row covers one article delivered to one point of sale.
            Dim SQL As String = "SELECT BO_DETTAGLIO.DB_CLI, BO_TESTATA.TB_CODSEDEOP, BO_TESTATA.TB_RAGSOC, BO_DETTAGLIO.DB_ART, MA_DESCRI, MA_CODRFID, MA_PESOSPECIFICO, sum(BO_DETTAGLIO.DB_QTA) AS TOTSCARICO "
            SQL += " FROM " + JoinPrincipale + " "
            SQL += Wh
            SQL += WhArt
            SQL += " GROUP BY BO_DETTAGLIO.DB_CLI, BO_TESTATA.TB_CODSEDEOP, BO_TESTATA.TB_RAGSOC, BO_DETTAGLIO.DB_ART, MA_DESCRI, MA_CODRFID, MA_PESOSPECIFICO"
            SQL += " ORDER BY BO_DETTAGLIO.DB_CLI, BO_TESTATA.TB_CODSEDEOP, BO_TESTATA.TB_RAGSOC, BO_DETTAGLIO.DB_ART"
            Dim DbWrkP As New DBReader(Nothing, Nothing, SQL)

            Do While DbWrkP.Read
                ' On desktop, DoEvents keeps the window responsive during long reads; web builds
                ' skip it.
                If IsWebProject() = False Then System.Windows.Forms.Application.DoEvents()

                ' An exception on one row abandons only that row, and the loop goes on with the
                ' next.
                Try
                    '0000000000000000000000000000000000000000000
                    Dim Good As Boolean = True
                    Dim PdV As Integer = 0

                    Dim RagSoc As String = Conv(DbWrkP.FieldValue("BO_TESTATA.TB_RAGSOC"), VariantType.String)
                    ' The point-of-sale label appends customer code and site code with no
                    ' separator, e.g. customer C01 and site 02 give "(C0102)".
                    RagSoc += " (" + Conv(DbWrkP.FieldValue("BO_DETTAGLIO.DB_CLI"), VariantType.String) + Conv(DbWrkP.FieldValue("BO_TESTATA.TB_CODSEDEOP"), VariantType.String) + ")"
                    Dim CodArticolo As String = Conv(DbWrkP.FieldValue("MA_CODRFID"), VariantType.String)
                    Dim Descrizione As String = Conv(DbWrkP.FieldValue("MA_DESCRI"), VariantType.String)
                    ' The summed quantity is rounded using the global price-decimals setting.
                    Dim TotalQta As Double = Arrotonda(Conv(DbWrkP.FieldValue("TOTSCARICO"), VariantType.Single), Arrotonda_GetValRound(Gea.GetGBL_DECIMALI_PREZZI))
                    Dim PesoSpecifico As Single = Conv(DbWrkP.FieldValue("MA_PESOSPECIFICO"), VariantType.Single)
                    ' The value is summed quantity times MA_PESOSPECIFICO, e.g. 12 × 10 = 120,
                    ' rounded like TotalQta.
                    Dim NumConfezione As Double = Arrotonda(TotalQta * PesoSpecifico, Arrotonda_GetValRound(Gea.GetGBL_DECIMALI_PREZZI))

                    ' Rows whose summed quantity is zero or negative go neither to the printout
                    ' nor to the file.
                    If TotalQta > 0 Then
                        PdV += 1

                        'Aggiunge riga
                        S = ""
                        S += ConvSSFixedLength(RagSoc, 35)
                        S += ConvSSFixedLength(CodArticolo, 15)
                        S += ConvSSFixedLength(Descrizione, 35)
                        ' The three numeric columns are printed in the order TotalQta,
                        ' PesoSpecifico, NumConfezione.
                        S += ConvNSFormat(TotalQta, PrintDecPrezzi, 13, True, True, False, False)
                        S += ConvNSFormat(PesoSpecifico, PrintDecPrezzi, 13, True, True, False, False)
                        S += ConvNSFormat(NumConfezione, PrintDecPrezzi, 13, True, True, False, False)
                        Stampante.AddRow(S)

                        S = ""
                        ' Each field, including the last, is followed by ';'.
                        S += Conv(RagSoc, VariantType.String) + ";"
                        S += Conv(CodArticolo, VariantType.String) + ";"
                        S += Conv(Descrizione, VariantType.String) + ";"
                        S += Conv(TotalQta, VariantType.String) + ";"
                        S += Conv(PesoSpecifico, VariantType.String) + ";"
                        S += Conv(NumConfezione, VariantType.String) + ";"
                        DWH.Add(S)
                    End If

                    '0000000000000000000000000000000000000000000
                Catch ex As Exception
                End Try
            Loop
            DbWrkP.Close()
            DbWrkP = Nothing

        Catch ex As Exception
            ' The error is reported, and the file write and print below still run with whatever
            ' rows were collected.
            ErroreGestito(NomePagina, "Registro Vendite", ErrInt.NoPrinter, "Errore di impostazione stampa", Nothing)
        End Try

        '-----------------------------------------------------------------------------
        'GENERA IL FILE CXP PER LA DITTA
        '-----------------------------------------------------------------------------
        If NomeFile <> "" Then
            IOWriteTextFile(NomeFile, DWH, False, False)
        End If


        '-----------------------------------------------------------------------------
        MyBase.Stampa_DbClassEseguiStampa(Stampante, False, True, False, True)


        Return 0
    End Function

    ''' <summary>
    ''' Builds one calendar event at InizioTrasp lasting DurataIntervento minutes, with the
    ''' destination customer's address as location, and writes it to an ICS file.
    ''' </summary>
    Public Sub InserisciSuCalendario()
        Dim Cliente As New AnagRead(Me.CliForDest, "*")
        Dim TitoloCal As String = Traduci("Intervento", GlobalLanguage.Lng_I) + " -> " + Conv(Cliente.DatiAnag.RagSoc, VariantType.String)

        Dim Desc As String
        Desc = TitoloCal
        Dim Luogo As String = Conv(Cliente.DatiAnag.Indi, VariantType.String) + Conv(Cliente.DatiAnag.Indi2, VariantType.String)
        Luogo += " - " + Conv(Cliente.DatiAnag.Com, VariantType.String)
        Dim Minuti As Integer = Conv(DurataIntervento, VariantType.Integer)
        ' The company email is used unless an employee is named and found with a non-empty email.
        Dim EMail As String = GetCOMPANY_EMAIL()
        If Me.Dipendente <> "" Then
            ' The employee is looked up by surname in CA_ANAG to obtain the code for loading the
            ' Dipendente record.
            Dim Cod As String = Conv(DBFunct.LeggiTabella("CA_ANAG", "WHERE AN_COGNOME = " + CSQL(Me.Dipendente, ConvSQL.STRING), "AN_COD"), VariantType.String)
            Dim Dip As New Dipendente(Cod, False)
            If Dip.Exist Then
                If Dip.DatiAnag.EMail <> "" Then EMail = Dip.DatiAnag.EMail
            End If
        End If

        Dim Events(0) As Calendar_WriteEvent
        Events(0).SetDefault(Me.InizioTrasp, Minuti, 0, TitoloCal, Desc, Luogo)
        Calendar_WriteFileICS(Events, EMail)
    End Sub

    ''' <summary>
    ''' Rebuilds the row collection with the same rows in the same order, changing one field on
    ''' each. Only "Lotto" is handled; any other Campo leaves the rows unchanged.
    ''' </summary>
    Public Sub Righe_ModificaValoreSuTutteLeRighe(Campo As String, Value As Object)
        Dim TmpColl As New Collection

        Dim RigaDDT As DDTCliente_Riga
        For Each RigaDDT In DDTCliente_Righe

            Select Case Campo
                Case "Lotto"
                    ' "?" leaves every lot unchanged.
                    If Value <> "?" Then RigaDDT.Prodotto.Lotto = Conv(Value, VariantType.String)

            End Select

            TmpColl.Add(RigaDDT)
        Next

        DDTCliente_Righe = TmpColl
        ' The flag is set even when no row was changed.
        LoadListView_RowManagement_Accesso_Avvenuto = True 'Questa informazione mi serve per forzare 
    End Sub


#Region "CROCE E DELIZIA NELL'EXPORT DAL GEA A PEPPOL"
    ''' <summary>
    ''' Returns yyyy-MM-dd with zero-padded month and day, e.g. month 3, day 5 gives "-03-05",
    ''' whatever the current culture.
    ''' </summary>
    Public Function Crea_E_DDT_Peppol_Date(DataIn As Date) As String
        'yyyy-MM-dd
        Return CStr(Year(DataIn)) + "-" + ConvNSConZero(Month(DataIn), 2) + "-" + ConvNSConZero(Microsoft.VisualBasic.DateAndTime.Day(DataIn), 2)
    End Function

    Public Function Crea_E_DDT_Peppol_Numeri(Value As Double, Optional nDec As Integer = 2) As String
        ' Rounds half away from zero and then forces a dot decimal separator, e.g. 2.125 with nDec
        ' 2 gives "2.13" even under a comma-decimal culture.
        Dim Dt As String = Conv(Conv(Math.Round(Value, nDec, MidpointRounding.AwayFromZero), VariantType.Double), VariantType.String)
        Dt = Dt.Replace(",", ".")
        Return Dt
    End Function

    Public Function Crea_E_DDT_Peppol_Importi(Value As Double, Optional nDec As Integer = 2) As String
        ' Amounts never use fewer than two decimals; 0 or 1 is raised to 2.
        If nDec < 2 Then nDec = 2
        Return ConvNSFormat(Value, nDec, 0, False, True, False, True)
    End Function
#End Region


End Class
