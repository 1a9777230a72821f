' Produces a register of sales and purchase lines for a date range as a spreadsheet document,
' optionally as PDF, and can narrow it by customer or supplier code, product family and article
' code. The single method reads three sources in turn: delivery-note lines, active invoice lines
' and passive invoice lines. It turns each row into a StampaRegistroBio_Riga, stores it in a keyed
' Collection, and puts the same key into a second Collection. That key collection is sorted as
' strings and then walked to print one header row per document and one article row per line with a
' non-zero quantity. Each extraction phase and the print phase has its own error handler, so a
' failure in one phase does not stop the others, and the document is still sent to output at the
' end.
Imports ClsB_Base
Imports System.ServiceModel

Partial Public Class Documenti
    Inherits DBClass

#Region "Stampe Excel Business Objects"
    ''' <summary>
    ''' Default bounds mean "no filter". An empty DaCliFor together with ACliFor "zzzzz" adds no
    ''' customer/supplier clause. The article range is ignored when DaCodArt is empty and ACodArt
    ''' starts with eight "z" characters, so an upper bound of eight z followed by other characters
    ''' still counts as open. PDF goes both to printer setup and to the final print call.
    ''' </summary>
    Public Sub StampaRegistroBio(NOTUSED_Preview As Boolean, DaData As Date, AData As Date, Optional DaCliFor As String = "", Optional ACliFor As String = "zzzzz", Optional Famiglia As String = "", Optional bMovAttivi As Boolean = True, Optional bMovPassivi As Boolean = True, Optional PDF As Boolean = False, Optional DaCodArt As String = "", Optional ACodArt As String = "zzzzzzzzzzzzzzzzzz")
        Dim DocTitle As String = "Stampa Registro "
        Dim P = Nothing
        Dim RigaDettaglio As String


        ' If neither kind of movement is requested, nothing would be extracted, so the user is
        ' warned and no printer is opened.
        If bMovAttivi = False And bMovPassivi = False Then
            Messaggio("Selezionare il tipo di stampa", "", True, False, False)
            Exit Sub
        End If

        ' The title wording follows the flags: both flags give "Vendite e Acquisti", and a single
        ' flag gives only its own word.
        If bMovAttivi = True And bMovPassivi = True Then
            DocTitle = DocTitle & "Vendite e Acquisti"
        Else
            If bMovAttivi = True Then DocTitle = DocTitle & "Vendite"
            If bMovPassivi = True Then DocTitle = DocTitle & "Acquisti"
        End If

        ' The filter strings are normalised here because they are later compared with their
        ' sentinel values and embedded in both the title and the SQL.
        DaCliFor = Conv(DaCliFor, VariantType.String, "")
        ACliFor = Conv(ACliFor, VariantType.String, "")
        Famiglia = Conv(Famiglia, VariantType.String, "")

        ' The translated base title gets the date range appended. Filters are added only when they
        ' differ from their defaults; for example, Famiglia "X" adds ", Famiglia X". The article
        ' range is never shown in the title.
        DocTitle = Traduci(DocTitle, GlobalLanguage.Italiano) & " " & Conv(DaData, VariantType.String, "") & "-" & Conv(AData, VariantType.String, "")
        If DaCliFor <> "" Or ACliFor <> "zzzzz" Then DocTitle = DocTitle & ", Clienti/Fornitori " & DaCliFor & "-" & ACliFor
        If Famiglia <> "" Then DocTitle = DocTitle & ", Famiglia " & Famiglia

        ' Opens an Excel-type document. A Nothing result means no printer was obtained, and the
        ' method ends without producing any output.
        P = Stampa_DbClassSetPrinter(Printer.TypePrint.ExcelDoc, PDF, , True, "ASK")
        If P Is Nothing Then Exit Sub
        P.PDoc.DocumentName = DocTitle

        '''''''''''''
        ' T E S T A '
        '''''''''''''
        Dim strT1 As String = ""
        ' First header row. Its widths 11, 13, 6, 31, 55 and 16 equal the widths of the document
        ' row built in the print loop (10+1, 3+1+1+7+1, 5+1, 31, 55, 16), so the labels line up
        ' over the values.
        strT1 = ""
        strT1 = strT1 & ConvSSFixedLength(Traduci("Data"), 11)
        strT1 = strT1 & ConvSSFixedLength(" " & Traduci("Numero Doc. "), 13)
        strT1 = strT1 & ConvSSFixedLength(Traduci("Cod."), 6)
        strT1 = strT1 & ConvSSFixedLength(Traduci("Cliente"), 31)
        strT1 = strT1 & ConvSSFixedLength(Traduci("Indirizzo"), 55)
        strT1 = strT1 & ConvSSFixedLength(Traduci("P.IVA/Cod.Fisc."), 16)
        P.AddRow(strT1, Printer.TypeOfRow.TestataTabella)

        ' Second header row, matching the article rows: 11 blank characters, then 19, 36, 21 and
        ' 3, then three right-aligned numeric columns of 7, 11 and 11.
        strT1 = ""
        strT1 = strT1 & ConvSSFixedLength("", 11)
        strT1 = strT1 & ConvSSFixedLength(Traduci("Codice Articolo"), 19)
        strT1 = strT1 & ConvSSFixedLength(Traduci("Articolo"), 36)
        strT1 = strT1 & ConvSSFixedLength(Traduci("Famiglia"), 21)
        strT1 = strT1 & ConvSSFixedLength(Traduci("U.M."), 3)
        strT1 = strT1 & ConvSSFixedLength(Traduci("Qta"), 7, True)
        strT1 = strT1 & ConvSSFixedLength(Traduci("Prezzo+Sc"), 11, True)
        strT1 = strT1 & ConvSSFixedLength(Traduci("Importo"), 11, True)
        P.AddRow(strT1, Printer.TypeOfRow.TestataTabella)

        ' ColRiga holds the line objects by key. ColRif holds the same keys as values, so it can
        ' be sorted and then used to read ColRiga in key order.
        Dim ColRiga As New Collection
        Dim ColRif As New Collection
        Call ClearCollection(ColRiga)
        Call ClearCollection(ColRif)

        ''''''''''''''''
        '''''''''''''''' 1 - DDT
        Try
            ' Delivery-note lines are read only for active movements. They are joined to their
            ' header for date, number and customer, to the causale table for the TA_VENDITA
            ' filter, to the customer master for address and tax codes, and to the article master
            ' for family and code filtering.
            If bMovAttivi = True Then
                Dim TabBO_DETTAGLIO As String = "BO_DETTAGLIO"
                Dim sJoin1 As String = TabBO_DETTAGLIO
                sJoin1 = DBCreaJoin(sJoin1, "BO_TESTATA", TabBO_DETTAGLIO & ".DB_NUMERO = BO_TESTATA.TB_NUMERO")
                sJoin1 = DBCreaJoin(sJoin1, "TA_CAUSALE", "BO_TESTATA.TB_CAUSALE = TA_CAUSALE.TA_COD")
                sJoin1 = DBCreaJoin(sJoin1, "AN_ANAG", "BO_TESTATA.TB_CLISPED = AN_ANAG.AN_COD")
                sJoin1 = DBCreaJoin(sJoin1, "MA_ANAG", TabBO_DETTAGLIO & ".DB_ART = MA_ANAG.MA_COD")
                sJoin1 = "FROM " & sJoin1

                Dim sSQL As String = "SELECT TB_CLISPED, TB_RAGSOC, TB_DATABOL_ES, TB_TIPO_ES, TB_NUMERO_ES, TB_TIPOEXT_ES, "
                sSQL = sSQL & "MA_FAMIGLIA, "
                sSQL = sSQL & "AN_INDI, AN_INDI2, AN_ZIP, AN_COM, AN_PIVA, AN_CFIS, "
                sSQL = sSQL & TabBO_DETTAGLIO & ".* "
                sSQL = sSQL & sJoin1
                ' BETWEEN includes both DaData and AData. Only lines whose causale has TA_VENDITA
                ' set are kept.
                sSQL = sSQL & " WHERE (TB_DATABOL_ES BETWEEN " & CSQL(Conv(DaData, VariantType.Date, ""), ConvSQL.Data, False) & " AND " & CSQL(Conv(AData, VariantType.Date, ""), ConvSQL.Data, False) & ") "
                sSQL = sSQL & " AND TA_VENDITA = " & CSQL(True, ConvSQL.Booleano, False)
                If Famiglia <> "" Then sSQL = sSQL & " AND MA_FAMIGLIA = " & CSQL(Conv(Famiglia, VariantType.String, ""), ConvSQL.Stringa, False)
                ' The article range uses the eight-"z" sentinel test described on the method,
                ' applied here to MA_COD.
                If DaCodArt <> "" Or Mid(ACodArt, 1, 8) <> "zzzzzzzz" Then
                    sSQL = sSQL & " AND (MA_COD BETWEEN " & CSQL(Conv(DaCodArt, VariantType.String, ""), ConvSQL.Stringa, False)
                    sSQL = sSQL & " AND " & CSQL(Conv(ACodArt, VariantType.String, ""), ConvSQL.Stringa, False) & ") "
                End If
                If DaCliFor <> "" Or ACliFor <> "zzzzz" Then
                    sSQL = sSQL & " AND (TB_CLISPED BETWEEN " & CSQL(Conv(DaCliFor, VariantType.String, ""), ConvSQL.Stringa, False)
                    sSQL = sSQL & " AND " & CSQL(Conv(ACliFor, VariantType.String, ""), ConvSQL.Stringa, False) & ") "
                End If
                ' This ORDER BY does not decide the printed order; the final order comes from
                ' sorting the composed keys.
                sSQL = sSQL & " ORDER BY TB_CLISPED DESC"

                Dim Rec_BODET = New DBReader(Nothing, Nothing, sSQL)
                Do While Rec_BODET.Read
                    ' DoEvents lets a desktop UI keep processing messages during long reads. It is
                    ' skipped in the web build, which has no Windows Forms message loop.
                    If IsWebProject() = False Then
                        System.Windows.Forms.Application.DoEvents()
                    End If

                    ' SetDefault is called before filling the fields, so any column not read below
                    ' keeps its default value.
                    Dim objDetRiga As New StampaRegistroBio_Riga
                    objDetRiga.SetDefault()
                    objDetRiga.NumInt = Conv(Rec_BODET.FieldValue("DB_NUMERO"), VariantType.Long, "")
                    objDetRiga.ProgrInt = Conv(Rec_BODET.FieldValue("DB_PROGR"), VariantType.Integer, "")
                    objDetRiga.CliSped = Conv(Rec_BODET.FieldValue("TB_CLISPED"), VariantType.String, "")
                    objDetRiga.RagSoc = Conv(Rec_BODET.FieldValue("TB_RAGSOC"), VariantType.String, "")
                    ' The two address lines are joined with no separator, then ", ", the ZIP code,
                    ' a space and the municipality. For example, parts "A", "B", "C", "D" give
                    ' "AB, C D", and all-empty parts give ", ".
                    objDetRiga.Indi = Conv(Rec_BODET.FieldValue("AN_INDI"), VariantType.String, "") & Conv(Rec_BODET.FieldValue("AN_INDI2"), VariantType.String, "") & ", " & Conv(Rec_BODET.FieldValue("AN_ZIP"), VariantType.String, "") & " " & Conv(Rec_BODET.FieldValue("AN_COM"), VariantType.String, "")
                    objDetRiga.PIVA = Conv(Rec_BODET.FieldValue("AN_PIVA"), VariantType.String, "")
                    ' When there is no VAT number, the fiscal code is shown in the same column.
                    If objDetRiga.PIVA = "" Then objDetRiga.PIVA = Conv(Rec_BODET.FieldValue("AN_CFIS"), VariantType.String, "")
                    objDetRiga.Famiglia = Conv(Rec_BODET.FieldValue("MA_FAMIGLIA"), VariantType.String, "")

                    objDetRiga.Prodotto.Art = Conv(Rec_BODET.FieldValue("DB_ART"), VariantType.String, "")
                    objDetRiga.Prodotto.DescrArt = Conv(Rec_BODET.FieldValue("DB_DESCRART"), VariantType.String, "")
                    objDetRiga.Prodotto.Pre.Prezzo = Conv(Rec_BODET.FieldValue("DB_PREZZO"), VariantType.Double, "")
                    objDetRiga.Prodotto.Pre.Sc1 = Conv(Rec_BODET.FieldValue("DB_SC1"), VariantType.Single, "")
                    objDetRiga.Prodotto.Pre.Sc2 = Conv(Rec_BODET.FieldValue("DB_SC2"), VariantType.Single, "")
                    objDetRiga.Prodotto.Pre.Sc3 = Conv(Rec_BODET.FieldValue("DB_SC3"), VariantType.Single, "")
                    objDetRiga.Prodotto.Qta.Qta = Conv(Rec_BODET.FieldValue("DB_QTA"), VariantType.Single, "")
                    objDetRiga.Prodotto.Qta.UnMis = Conv(Rec_BODET.FieldValue("DB_UNMIS"), VariantType.String, "")

                    objDetRiga.Num_Es.Data = Conv(Rec_BODET.FieldValue("TB_DATABOL_ES"), VariantType.Date, "")
                    objDetRiga.Num_Es.Serie = Conv(Rec_BODET.FieldValue("TB_TIPO_ES"), VariantType.String, "")
                    objDetRiga.Num_Es.Numero = Conv(Rec_BODET.FieldValue("TB_NUMERO_ES"), VariantType.Long, "")
                    objDetRiga.Num_Es.Ext = Conv(Rec_BODET.FieldValue("TB_TIPOEXT_ES"), VariantType.String, "")

                    ' The key is the side flag "A", the 8-character date, "DDT", the internal
                    ' number formatted 10 wide and the line progressive formatted 4 wide: 26
                    ' characters in all. Sorting keys as strings orders by side, then date, then
                    ' type, number and line. The first 22 characters identify one document.
                    Dim sKEY As String = ""
                    sKEY = sKEY & "A"
                    sKEY = sKEY & ConvD_AAAAMMGG(objDetRiga.Num_Es.Data)
                    sKEY = sKEY & "DDT"
                    sKEY = sKEY & ConvNSFormat(objDetRiga.NumInt, 0, 10, False, True, True)
                    sKEY = sKEY & ConvNSFormat(objDetRiga.ProgrInt, 0, 4, False, True, True)

                    ' Collection.Add raises an exception if the key already exists. The Catch
                    ' below then handles it, the loop stops, and the remaining rows of this source
                    ' are not collected.
                    ColRiga.Add(objDetRiga, sKEY)
                    ColRif.Add(sKEY, sKEY)

                Loop
                Rec_BODET.Close()
                Rec_BODET = Nothing
            End If
        Catch ex As Exception
            ' The error is reported and processing moves on to the next source. Rows already added
            ' stay in the collections and are printed.
            ErroreGestito(NomePagina, "Stampa Registro Bio", ErrInt.Generic, "Errore durante estrazione DDT")
        End Try

        ''''''''''''''''''''
        '''''''''''''''''''' 2 - Fatture Attive
        Try
            ' Active invoice lines have the same shape as delivery notes. Here the filter is
            ' TA_MOVMAG on the invoice type, and the customer comes from TF_CLISPED.
            If bMovAttivi = True Then
                Dim TabFA_DFAT As String = "FA_DFAT"
                Dim sJoin1 As String = TabFA_DFAT
                sJoin1 = DBCreaJoin(sJoin1, "FA_TFAT", TabFA_DFAT & ".DF_NUMERO = FA_TFAT.TF_NUMERO")
                sJoin1 = DBCreaJoin(sJoin1, "TA_TIPOFATTURA", "FA_TFAT.TF_TIPO = TA_TIPOFATTURA.TA_COD")
                sJoin1 = DBCreaJoin(sJoin1, "AN_ANAG", "FA_TFAT.TF_CLISPED = AN_ANAG.AN_COD")
                sJoin1 = DBCreaJoin(sJoin1, "MA_ANAG", TabFA_DFAT & ".DF_ART = MA_ANAG.MA_COD")
                sJoin1 = "FROM " & sJoin1

                Dim sSQL As String = "SELECT TF_CLISPED, TF_RAGSOC, TF_DATAFAT_ES, TF_TIPO_ES, TF_NUMERO_ES, TF_TIPOEXT_ES, "
                sSQL = sSQL & "MA_FAMIGLIA, "
                sSQL = sSQL & "AN_INDI, AN_INDI2, AN_ZIP, AN_COM, AN_PIVA, AN_CFIS, "
                sSQL = sSQL & TabFA_DFAT & ".* "
                sSQL = sSQL & sJoin1
                sSQL = sSQL & " WHERE (TF_DATAFAT_ES BETWEEN " & CSQL(Conv(DaData, VariantType.Date, ""), ConvSQL.Data, False) & " AND " & CSQL(Conv(AData, VariantType.Date, ""), ConvSQL.Data, False) & ") "
                ' Only invoice types with TA_MOVMAG set are included.
                sSQL = sSQL & " AND TA_MOVMAG = " & CSQL(True, ConvSQL.Booleano, False)
                If Famiglia <> "" Then sSQL = sSQL & " AND MA_FAMIGLIA = " & CSQL(Conv(Famiglia, VariantType.String, ""), ConvSQL.Stringa, False)
                If DaCodArt <> "" Or Mid(ACodArt, 1, 8) <> "zzzzzzzz" Then
                    sSQL = sSQL & " AND (MA_COD BETWEEN " & CSQL(Conv(DaCodArt, VariantType.String, ""), ConvSQL.Stringa, False)
                    sSQL = sSQL & " AND " & CSQL(Conv(ACodArt, VariantType.String, ""), ConvSQL.Stringa, False) & ") "
                End If
                If DaCliFor <> "" Or ACliFor <> "zzzzz" Then
                    sSQL = sSQL & " AND (TF_CLISPED BETWEEN " & CSQL(Conv(DaCliFor, VariantType.String, ""), ConvSQL.Stringa, False)
                    sSQL = sSQL & " AND " & CSQL(Conv(ACliFor, VariantType.String, ""), ConvSQL.Stringa, False) & ") "
                End If
                sSQL = sSQL & " ORDER BY TF_CLISPED DESC"

                Dim Rec_BODET = New DBReader(Nothing, Nothing, sSQL)
                Do While Rec_BODET.Read
                    If IsWebProject() = False Then
                        System.Windows.Forms.Application.DoEvents()
                    End If

                    Dim objDetRiga As New StampaRegistroBio_Riga
                    objDetRiga.SetDefault()
                    objDetRiga.NumInt = Conv(Rec_BODET.FieldValue("DF_NUMERO"), VariantType.Long, "")
                    objDetRiga.ProgrInt = Conv(Rec_BODET.FieldValue("DF_PROGR"), VariantType.Integer, "")
                    objDetRiga.CliSped = Conv(Rec_BODET.FieldValue("TF_CLISPED"), VariantType.String, "")
                    objDetRiga.RagSoc = Conv(Rec_BODET.FieldValue("TF_RAGSOC"), VariantType.String, "")
                    objDetRiga.Indi = Conv(Rec_BODET.FieldValue("AN_INDI"), VariantType.String, "") & Conv(Rec_BODET.FieldValue("AN_INDI2"), VariantType.String, "") & ", " & Conv(Rec_BODET.FieldValue("AN_ZIP"), VariantType.String, "") & " " & Conv(Rec_BODET.FieldValue("AN_COM"), VariantType.String, "")
                    objDetRiga.PIVA = Conv(Rec_BODET.FieldValue("AN_PIVA"), VariantType.String, "")
                    If objDetRiga.PIVA = "" Then objDetRiga.PIVA = Conv(Rec_BODET.FieldValue("AN_CFIS"), VariantType.String, "")
                    objDetRiga.Famiglia = Conv(Rec_BODET.FieldValue("MA_FAMIGLIA"), VariantType.String, "")

                    objDetRiga.Prodotto.Art = Conv(Rec_BODET.FieldValue("DF_ART"), VariantType.String, "")
                    objDetRiga.Prodotto.DescrArt = Conv(Rec_BODET.FieldValue("DF_DESCRART"), VariantType.String, "")
                    objDetRiga.Prodotto.Pre.Prezzo = Conv(Rec_BODET.FieldValue("DF_PREZZO"), VariantType.Double, "")
                    objDetRiga.Prodotto.Pre.Sc1 = Conv(Rec_BODET.FieldValue("DF_SC1"), VariantType.Single, "")
                    objDetRiga.Prodotto.Pre.Sc2 = Conv(Rec_BODET.FieldValue("DF_SC2"), VariantType.Single, "")
                    objDetRiga.Prodotto.Pre.Sc3 = Conv(Rec_BODET.FieldValue("DF_SC3"), VariantType.Single, "")
                    objDetRiga.Prodotto.Qta.Qta = Conv(Rec_BODET.FieldValue("DF_QTA"), VariantType.Single, "")
                    objDetRiga.Prodotto.Qta.UnMis = Conv(Rec_BODET.FieldValue("DF_UNMIS"), VariantType.String, "")

                    objDetRiga.Num_Es.Data = Conv(Rec_BODET.FieldValue("TF_DATAFAT_ES"), VariantType.Date, "")
                    objDetRiga.Num_Es.Serie = Conv(Rec_BODET.FieldValue("TF_TIPO_ES"), VariantType.String, "")
                    objDetRiga.Num_Es.Numero = Conv(Rec_BODET.FieldValue("TF_NUMERO_ES"), VariantType.Long, "")
                    objDetRiga.Num_Es.Ext = Conv(Rec_BODET.FieldValue("TF_TIPOEXT_ES"), VariantType.String, "")

                    ' The "FAT" tag keeps invoice keys distinct from delivery-note keys with the
                    ' same internal number and line. On the same side and date, DDT keys sort
                    ' before FAT keys because "D" comes before "F".
                    Dim sKEY As String = ""
                    sKEY = sKEY & "A"
                    sKEY = sKEY & ConvD_AAAAMMGG(objDetRiga.Num_Es.Data)
                    sKEY = sKEY & "FAT"
                    sKEY = sKEY & ConvNSFormat(objDetRiga.NumInt, 0, 10, False, True, True)
                    sKEY = sKEY & ConvNSFormat(objDetRiga.ProgrInt, 0, 4, False, True, True)

                    ColRiga.Add(objDetRiga, sKEY)
                    ColRif.Add(sKEY, sKEY)

                Loop
                Rec_BODET.Close()
                Rec_BODET = Nothing
            End If
        Catch ex As Exception
            ErroreGestito(NomePagina, "Stampa Registro Bio", ErrInt.Generic, "Errore durante estrazione Fatture Attive")
        End Try

        ''''''''''''''''''''
        '''''''''''''''''''' 3 - Fatture Passive
        Try
            ' Passive invoice lines are read only for purchases. The supplier (TF_FORN,
            ' TF_RAGSOCFORN) is joined to the same master table as customers.
            If bMovPassivi = True Then
                Dim TabFF_DFAT As String = "FF_DFAT"
                Dim sJoin1 As String = TabFF_DFAT
                sJoin1 = DBCreaJoin(sJoin1, "FF_TFAT", TabFF_DFAT & ".DF_NUMERO = FF_TFAT.TF_NUMERO")
                sJoin1 = DBCreaJoin(sJoin1, "TA_TIPOFATTURA", "FF_TFAT.TF_TIPO = TA_TIPOFATTURA.TA_COD")
                sJoin1 = DBCreaJoin(sJoin1, "AN_ANAG", "FF_TFAT.TF_FORN = AN_ANAG.AN_COD")
                sJoin1 = DBCreaJoin(sJoin1, "MA_ANAG", TabFF_DFAT & ".DF_ART = MA_ANAG.MA_COD")
                sJoin1 = "FROM " & sJoin1

                Dim sSQL As String = "SELECT TF_FORN, TF_RAGSOCFORN, TF_DATAFAT_ES, TF_TIPO_ES, TF_NUMERO_ES, TF_TIPOEXT_ES, "
                sSQL = sSQL & "MA_FAMIGLIA, "
                sSQL = sSQL & "AN_INDI, AN_INDI2, AN_ZIP, AN_COM, AN_PIVA, AN_CFIS, "
                sSQL = sSQL & TabFF_DFAT & ".* "
                sSQL = sSQL & sJoin1
                sSQL = sSQL & " WHERE (TF_DATAFAT_ES BETWEEN " & CSQL(Conv(DaData, VariantType.Date, ""), ConvSQL.Data, False) & " AND " & CSQL(Conv(AData, VariantType.Date, ""), ConvSQL.Data, False) & ") "
                sSQL = sSQL & " AND TA_MOVMAG = " & CSQL(True, ConvSQL.Booleano, False)
                If Famiglia <> "" Then sSQL = sSQL & " AND MA_FAMIGLIA = " & CSQL(Conv(Famiglia, VariantType.String, ""), ConvSQL.Stringa, False)
                If DaCodArt <> "" Or Mid(ACodArt, 1, 8) <> "zzzzzzzz" Then
                    sSQL = sSQL & " AND (MA_COD BETWEEN " & CSQL(Conv(DaCodArt, VariantType.String, ""), ConvSQL.Stringa, False)
                    sSQL = sSQL & " AND " & CSQL(Conv(ACodArt, VariantType.String, ""), ConvSQL.Stringa, False) & ") "
                End If
                ' Suppliers are filtered with the same DaCliFor/ACliFor bounds used for customers.
                If DaCliFor <> "" Or ACliFor <> "zzzzz" Then
                    sSQL = sSQL & " AND (TF_FORN BETWEEN " & CSQL(Conv(DaCliFor, VariantType.String, ""), ConvSQL.Stringa, False)
                    sSQL = sSQL & " AND " & CSQL(Conv(ACliFor, VariantType.String, ""), ConvSQL.Stringa, False) & ") "
                End If
                sSQL = sSQL & " ORDER BY TF_FORN DESC"

                Dim Rec_BODET = New DBReader(Nothing, Nothing, sSQL)
                Do While Rec_BODET.Read
                    If IsWebProject() = False Then
                        System.Windows.Forms.Application.DoEvents()
                    End If

                    Dim objDetRiga As New StampaRegistroBio_Riga
                    objDetRiga.SetDefault()
                    objDetRiga.NumInt = Conv(Rec_BODET.FieldValue("DF_NUMERO"), VariantType.Long, "")
                    objDetRiga.ProgrInt = Conv(Rec_BODET.FieldValue("DF_PROGR"), VariantType.Integer, "")
                    ' The supplier code and name go into the same CliSped and RagSoc fields, so
                    ' the print loop treats them exactly like customers.
                    objDetRiga.CliSped = Conv(Rec_BODET.FieldValue("TF_FORN"), VariantType.String, "")
                    objDetRiga.RagSoc = Conv(Rec_BODET.FieldValue("TF_RAGSOCFORN"), VariantType.String, "")
                    objDetRiga.Indi = Conv(Rec_BODET.FieldValue("AN_INDI"), VariantType.String, "") & Conv(Rec_BODET.FieldValue("AN_INDI2"), VariantType.String, "") & ", " & Conv(Rec_BODET.FieldValue("AN_ZIP"), VariantType.String, "") & " " & Conv(Rec_BODET.FieldValue("AN_COM"), VariantType.String, "")
                    objDetRiga.PIVA = Conv(Rec_BODET.FieldValue("AN_PIVA"), VariantType.String, "")
                    If objDetRiga.PIVA = "" Then objDetRiga.PIVA = Conv(Rec_BODET.FieldValue("AN_CFIS"), VariantType.String, "")
                    objDetRiga.Famiglia = Conv(Rec_BODET.FieldValue("MA_FAMIGLIA"), VariantType.String, "")

                    objDetRiga.Prodotto.Art = Conv(Rec_BODET.FieldValue("DF_ART"), VariantType.String, "")
                    objDetRiga.Prodotto.DescrArt = Conv(Rec_BODET.FieldValue("DF_DESCRART"), VariantType.String, "")
                    objDetRiga.Prodotto.Pre.Prezzo = Conv(Rec_BODET.FieldValue("DF_PREZZO"), VariantType.Double, "")
                    objDetRiga.Prodotto.Pre.Sc1 = Conv(Rec_BODET.FieldValue("DF_SC1"), VariantType.Single, "")
                    objDetRiga.Prodotto.Pre.Sc2 = Conv(Rec_BODET.FieldValue("DF_SC2"), VariantType.Single, "")
                    objDetRiga.Prodotto.Pre.Sc3 = Conv(Rec_BODET.FieldValue("DF_SC3"), VariantType.Single, "")
                    objDetRiga.Prodotto.Qta.Qta = Conv(Rec_BODET.FieldValue("DF_QTA"), VariantType.Single, "")
                    objDetRiga.Prodotto.Qta.UnMis = Conv(Rec_BODET.FieldValue("DF_UNMIS"), VariantType.String, "")

                    objDetRiga.Num_Es.Data = Conv(Rec_BODET.FieldValue("TF_DATAFAT_ES"), VariantType.Date, "")
                    objDetRiga.Num_Es.Serie = Conv(Rec_BODET.FieldValue("TF_TIPO_ES"), VariantType.String, "")
                    objDetRiga.Num_Es.Numero = Conv(Rec_BODET.FieldValue("TF_NUMERO_ES"), VariantType.Long, "")
                    objDetRiga.Num_Es.Ext = Conv(Rec_BODET.FieldValue("TF_TIPOEXT_ES"), VariantType.String, "")

                    Dim sKEY As String = ""
                    ' The "P" side flag sorts after "A", so after sorting, every purchase key
                    ' follows every sale key. The print loop relies on this order to insert the
                    ' purchases section once.
                    sKEY = sKEY & "P"
                    sKEY = sKEY & ConvD_AAAAMMGG(objDetRiga.Num_Es.Data)
                    sKEY = sKEY & "FAT"
                    sKEY = sKEY & ConvNSFormat(objDetRiga.NumInt, 0, 10, False, True, True)
                    sKEY = sKEY & ConvNSFormat(objDetRiga.ProgrInt, 0, 4, False, True, True)

                    ColRiga.Add(objDetRiga, sKEY)
                    ColRif.Add(sKEY, sKEY)

                Loop
                Rec_BODET.Close()
                Rec_BODET = Nothing
            End If
        Catch ex As Exception
            ErroreGestito(NomePagina, "Stampa Registro Bio", ErrInt.Generic, "Errore durante estrazione Fatture Passive")
        End Try

        '''''''''''''''''''''
        ''''''''''''''''''''' Riordino tutto in base alla chiave inserita
        Call Collection_SortXString(ColRif)

        ' The "VENDITE" banner, indented 64 characters, appears only when both sides are printed.
        If bMovAttivi = True And bMovPassivi = True Then
            P.AddRow("")
            P.AddRow(ConvSSFixedLength("", 64) & Traduci("VENDITE"))
        End If
        Try
            ' CurrC tracks which side is being printed, and CurrKEY holds the 22-character
            ' document prefix last given a header row.
            Dim CurrC As String = "A"
            Dim CurrKEY As String = ""
            Dim CurrProdKey As String = ""
            For Each CurrProdKey In ColRif
                ' Each sorted key fetches its line object from ColRiga.
                Dim objDettaliato As StampaRegistroBio_Riga = ColRiga(CurrProdKey)
                If bMovAttivi = True And bMovPassivi = True Then
                    ' On the first "P" key, a page break and an "ACQUISTI" banner are added. CurrC
                    ' then changes, so this happens only once. With only one side requested, no
                    ' banner is printed.
                    If CurrC = "A" And Mid(CurrProdKey, 1, 1) = "P" Then
                        CurrC = "P"
                        P.AddAfterPage()
                        P.AddRow("")
                        P.AddRow(ConvSSFixedLength("", 64) & Traduci("ACQUISTI"))
                    End If
                End If
                ' A new header row is written only when the side, date, type or document number
                ' changes, so all lines of one document share a single header.
                If Mid(CurrProdKey, 1, 22) <> CurrKEY Then
                    CurrKEY = Mid(CurrProdKey, 1, 22)
                    P.AddRow("")
                    RigaDettaglio = ""
                    RigaDettaglio = RigaDettaglio & ConvSSFixedLength(Conv(objDettaliato.Num_Es.Data, VariantType.String, ""), 10)
                    RigaDettaglio = RigaDettaglio & ConvSSFixedLength("", 1)
                    ' With a 1-character side flag and an 8-character date, characters 10–12 of
                    ' the key hold "DDT" or "FAT". This fills the type part of the 13-wide
                    ' document-number column.
                    RigaDettaglio = RigaDettaglio & ConvSSFixedLength(Conv(Mid(CurrProdKey, 10, 3), VariantType.String, ""), 3)
                    RigaDettaglio = RigaDettaglio & ConvSSFixedLength("", 1)
                    RigaDettaglio = RigaDettaglio & ConvSSFixedLength(Conv(objDettaliato.Num_Es.Serie, VariantType.String, ""), 1)
                    ' The series letter and the 7-wide external number together fill the rest of
                    ' that column, followed by one space.
                    RigaDettaglio = RigaDettaglio & ConvSSFixedLength(ConvNSFormat(objDettaliato.Num_Es.Numero, 0, 7, False), 7)
                    RigaDettaglio = RigaDettaglio & ConvSSFixedLength("", 1)
                    RigaDettaglio = RigaDettaglio & ConvSSFixedLength(Conv(objDettaliato.CliSped, VariantType.String, ""), 5)
                    RigaDettaglio = RigaDettaglio & ConvSSFixedLength("", 1)
                    RigaDettaglio = RigaDettaglio & ConvSSFixedLength(Conv(objDettaliato.RagSoc, VariantType.String, ""), 31)

                    RigaDettaglio = RigaDettaglio & ConvSSFixedLength(Conv(objDettaliato.Indi, VariantType.String, ""), 55)

                    RigaDettaglio = RigaDettaglio & ConvSSFixedLength(Conv(objDettaliato.PIVA, VariantType.String, ""), 16)

                    P.AddRow(RigaDettaglio)
                End If

                ' Lines with zero quantity print no article row. Their document header may still
                ' have been printed above.
                If Conv(objDettaliato.Prodotto.Qta.Qta, VariantType.Single, "") <> 0 Then

                    ' The value from Pre.Importo() is printed under the "Prezzo+Sc" column. The
                    ' value from CalcolaImporto, which uses the quantity, is printed under
                    ' "Importo".
                    Dim TotaleFattura As Double = objDettaliato.Prodotto.Pre.Importo()
                    Dim PrezzoTotScontato As Double = CalcolaImporto(objDettaliato.Prodotto.Pre, objDettaliato.Prodotto.Qta.Qta, 0)

                    RigaDettaglio = ""
                    RigaDettaglio = RigaDettaglio & ConvSSFixedLength("", 11)
                    RigaDettaglio = RigaDettaglio & ConvSSFixedLength(Conv(objDettaliato.Prodotto.Art, VariantType.String, ""), 18)
                    RigaDettaglio = RigaDettaglio & ConvSSFixedLength("", 1)
                    RigaDettaglio = RigaDettaglio & ConvSSFixedLength(Conv(objDettaliato.Prodotto.DescrArt, VariantType.String, ""), 35)
                    RigaDettaglio = RigaDettaglio & ConvSSFixedLength("", 1)
                    RigaDettaglio = RigaDettaglio & ConvSSFixedLength(Conv(objDettaliato.Famiglia, VariantType.String, ""), 20)
                    RigaDettaglio = RigaDettaglio & ConvSSFixedLength("", 1)
                    RigaDettaglio = RigaDettaglio & ConvSSFixedLength(Conv(objDettaliato.Prodotto.Qta.UnMis, VariantType.String, ""), 3)
                    ' The quantity is right-aligned in 7 characters to match the "Qta" header.
                    RigaDettaglio = RigaDettaglio & ConvSSFixedLength(Conv(objDettaliato.Prodotto.Qta.Qta, VariantType.String, ""), 7, True)

                    ' Both amounts are written with 2 decimals in 11-character right-aligned
                    ' fields, with no separator, matching the last two header columns.
                    RigaDettaglio = RigaDettaglio & ConvNSFormat(TotaleFattura, 2, 11, True)
                    RigaDettaglio = RigaDettaglio & ConvNSFormat(PrezzoTotScontato, 2, 11, True)

                    P.AddRow(RigaDettaglio)
                End If

            Next
        Catch ex As Exception
            ' An error here stops the remaining rows, but the document built so far is still
            ' finalised below.
            ErroreGestito(NomePagina, "Stampa Registro Bio", ErrInt.Generic, "Errore durante stampa")
        End Try


        ' Output is produced after all phases even if some of them failed, so the register then
        ' contains only the rows that were collected and printed.
        Stampa_DbClassEseguiStampa(P, PDF)

    End Sub

#End Region

End Class
