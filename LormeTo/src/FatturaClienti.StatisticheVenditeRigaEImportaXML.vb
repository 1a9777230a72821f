' Extends the customer invoice class with sales statistics, XML import, warehouse assembly and
' document generation. UCWPF_SLV_Statistiche_Vendite_AggiungiRiga turns the Stat_ accumulator
' fields, which the caller fills beforehand, into one row for a list view's table, a DataTable or
' both. XML import works in three steps. ImportaXML_PK_SetRenum gives each imported header its
' internal number and records it in ImportaXML_collNewPK under the external number as text.
' ImportaXML_PK_GetRenum then uses that mapping to renumber detail rows, so it needs the header to
' be handled first. ImportaXML_PK_SalvaTuttiIRecord finally reloads and saves every mapped
' invoice.
Imports ClsB_Base
Imports ClsB_BaseUC
Imports DorroVo
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports System.Xml


Partial Public Class FatturaClienti
    Inherits Documenti       '------------  Classe padre


#Region " >>>>  Proprietà di Istanza "

    '------------------------------------------------------------------
    '  R I G H E    de L
    '------------------------------------------------------------------


#End Region


#Region " ************** Procedure RIFERITE ************* "

    ''---------------------------------------------------------------------------------------
    '' <summary>
    ''     Inserisce i dati x l'analisi delle vendite
    '' </summary>
    '' <param name="GroupBy">Scelta di raggruppamento descrizione riga: Articolo / descrizione / proprio articolo</param>
    ''---------------------------------------------------------------------------------------
    Private Sub UCWPF_SLV_Statistiche_Vendite_AggiungiRiga(UC_ListWiew As UCWPF_SuperListView, ByRef DT As DataTable, _
                                                           DaData As Date, AData As Date, GroupBy As String, _
                                                           Optional InsColPercRicavo As Boolean = False, _
                                                           Optional StatPerQta As Boolean = False, _
                                                           Optional RiepilogoCommerciale As Boolean = False, _
                                                           Optional RiepilogoPerMese As Boolean = False)  'Compilo anche in senso inverso ..DT..
        ' Any exception reaching the outer Catch is rethrown unchanged, and no row is added to
        ' either target.
        Try
            ' An empty code means there is nothing to report, so neither target gets a row. The
            ' Stat_ fields must already hold the totals for this code when the method is called.
            If Stat_Cod = "" Then Return

            ' Average price per piece, for example an amount of 1000 over a quantity of 40 gives
            ' 25. A zero quantity leaves it at 0 and avoids dividing by zero.
            Dim PerPezzo As Double = 0
            If Stat_TotQta <> 0 Then
                PerPezzo = Arrotonda(Stat_Impo(0) / Stat_TotQta)
            End If
            ' Share of the period's revenue as a percentage, for example 1000 out of 8000 gives
            ' 0.125, which becomes 12.5. A period total of zero or below leaves it at 0.
            Dim PerFatt As Double = 0
            Try
                If Stat_TotaleFattPeriodo > 0 Then
                    PerFatt = Stat_Impo(0) / Stat_TotaleFattPeriodo
                    PerFatt = Arrotonda(PerFatt * 100)
                End If
            Catch ex As Exception
                ' A failure in the percentage calculation is swallowed, and PerFatt keeps whatever
                ' value it had reached.
                Dim s As String = ""
            End Try
            PerFatt = Conv(PerFatt, VariantType.Double, "")


            '-------------------------
            '''' LISTVIEW screen
            '-------------------------
            Dim RowList As DataRow = Nothing
            ' The row is built only when a list view is passed. Its table must already have every
            ' column written below, or the outer Catch rethrows.
            If UC_ListWiew IsNot Nothing Then
                RowList = UC_ListWiew.table.NewRow()
                RowList.Item("CODART") = Conv(Stat_Cod, VariantType.String, "")
                RowList.Item("DESCRART") = Conv(Stat_Desc, VariantType.String, "")

                ' The list view gets IMPORTO rounded, while the DataTable copy at the DataTable
                ' section stores it unrounded.
                RowList.Item("IMPORTO") = Arrotonda(Conv(Stat_Impo(0), VariantType.Double, ""))
                RowList.Item("QTA") = Arrotonda(Conv(Stat_TotQta, VariantType.Single, ""))
                RowList.Item("PRMEDIO") = Arrotonda(Conv(PerPezzo, VariantType.Double, ""))
                RowList.Item("PERCFATT") = Conv(PerFatt, VariantType.Double, "")

                ' The commercial summary copies slots 1 to 5 of either the quantity array or the
                ' amount array into the five comparison columns. StatPerQta chooses which array is
                ' used.
                If RiepilogoCommerciale Then
                    If StatPerQta Then
                        RowList.Item("ULTANNO") = Arrotonda(Conv(Stat_Qta(1), VariantType.Single, ""))
                        RowList.Item("ULTMESE") = Arrotonda(Conv(Stat_Qta(2), VariantType.Single, ""))

                        RowList.Item("ANNOPREC") = Arrotonda(Conv(Stat_Qta(3), VariantType.Single, ""))
                        RowList.Item("ULTMESE_ANNOPREC") = Arrotonda(Conv(Stat_Qta(4), VariantType.Single, ""))
                        RowList.Item("MESESUCC_ANNOPREC") = Arrotonda(Conv(Stat_Qta(5), VariantType.Single, ""))
                    Else
                        RowList.Item("ULTANNO") = Arrotonda(Conv(Stat_Impo(1), VariantType.Double, ""))
                        RowList.Item("ULTMESE") = Arrotonda(Conv(Stat_Impo(2), VariantType.Double, ""))

                        RowList.Item("ANNOPREC") = Arrotonda(Conv(Stat_Impo(3), VariantType.Double, ""))
                        RowList.Item("ULTMESE_ANNOPREC") = Arrotonda(Conv(Stat_Impo(4), VariantType.Double, ""))
                        RowList.Item("MESESUCC_ANNOPREC") = Arrotonda(Conv(Stat_Impo(5), VariantType.Double, ""))
                    End If
                End If

            End If


            '-------------------------
            '''' DATATABLE
            '-------------------------
            Dim RowTable As DataRow = Nothing
            ' The DataTable row mirrors the list view row column for column, except that IMPORTO
            ' is not rounded. DT is only added to, never replaced, even though it is passed ByRef.
            If DT IsNot Nothing Then
                RowTable = DT.NewRow()
                RowTable.Item("CODART") = Conv(Stat_Cod, VariantType.String, "")
                RowTable.Item("DESCRART") = Conv(Stat_Desc, VariantType.String, "")

                RowTable.Item("IMPORTO") = Conv(Stat_Impo(0), VariantType.Double, "")
                RowTable.Item("QTA") = Arrotonda(Conv(Stat_TotQta, VariantType.Single, ""))
                RowTable.Item("PRMEDIO") = Arrotonda(Conv(PerPezzo, VariantType.Double, ""))
                RowTable.Item("PERCFATT") = Conv(PerFatt, VariantType.Double, "")

                If RiepilogoCommerciale Then
                    If StatPerQta Then
                        RowTable.Item("ULTANNO") = Arrotonda(Conv(Stat_Qta(1), VariantType.Single, ""))
                        RowTable.Item("ULTMESE") = Arrotonda(Conv(Stat_Qta(2), VariantType.Single, ""))

                        RowTable.Item("ANNOPREC") = Arrotonda(Conv(Stat_Qta(3), VariantType.Single, ""))
                        RowTable.Item("ULTMESE_ANNOPREC") = Arrotonda(Conv(Stat_Qta(4), VariantType.Single, ""))
                        RowTable.Item("MESESUCC_ANNOPREC") = Arrotonda(Conv(Stat_Qta(5), VariantType.Single, ""))
                    Else
                        RowTable.Item("ULTANNO") = Arrotonda(Conv(Stat_Impo(1), VariantType.Double, ""))
                        RowTable.Item("ULTMESE") = Arrotonda(Conv(Stat_Impo(2), VariantType.Double, ""))

                        RowTable.Item("ANNOPREC") = Arrotonda(Conv(Stat_Impo(3), VariantType.Double, ""))
                        RowTable.Item("ULTMESE_ANNOPREC") = Arrotonda(Conv(Stat_Impo(4), VariantType.Double, ""))
                        RowTable.Item("MESESUCC_ANNOPREC") = Arrotonda(Conv(Stat_Impo(5), VariantType.Double, ""))
                    End If
                End If

            End If

            ' The cost and markup columns are filled only on request. Both targets then need
            ' VALTOT, VALUNIT, PERCRICAVO, COMPUSATI and COMPUSATI_PERPEZZO.
            If InsColPercRicavo Then
                Dim ValTot As Double = 0
                Dim ValUnit As Double = 0
                Dim PercRicavo As Double = 0
                Dim Compusati As String = ""
                Dim CompusatiPerPezzo As String = ""
                Try
                    ' Cost is looked up in the warehouse only when no purchase total was
                    ' accumulated and the grouping is by article. GroupBy is compared with the
                    ' translated label, so callers must pass the translated text.
                    If Stat_TotAcq = 0 And GroupBy = Traduci("Articolo") Then
                        Dim obj As New Maga(Stat_Cod, True)
                        ' Unit value at current cost over the statistics period. It is multiplied
                        ' by the total quantity to give the total value.
                        ValUnit = obj.GetValore(GEA_TipoValorizzazione.CostoCorrente, DaData, AData, "", "", 1, 0, Gea.ArrotondamentoPrezzi)
                        ValTot += ValUnit * Stat_TotQta
                        ' Stat_TotAcq is a shared field, so this computed cost stays in it after
                        ' the call. It also feeds the markup calculation below.
                        Stat_TotAcq += ValUnit * Stat_TotQta
                        ' For articles with a bill of materials, each component becomes one text
                        ' line ending in CR-LF. For example, a component quantity of 2 with 40
                        ' pieces sold gives "80 Name (Code)" in COMPUSATI and "2 Name (Code)" in
                        ' COMPUSATI_PERPEZZO.
                        If obj.HasDistintaBase Then
                            For Each objDB As Maga_DistintaBase In obj.DistintaBases
                                Dim Descr As String = " "
                                Descr += objDB.Descri
                                Descr += " (" & objDB.CodFiglio & ")" & vbCrLf
                                Compusati += CStr(objDB.Qta * Stat_TotQta) & Descr
                                CompusatiPerPezzo += CStr(objDB.Qta) & Descr
                            Next
                        End If
                    End If
                    ' Markup over cost as a percentage, for example sales of 1000 against a cost
                    ' of 800 give 1.25, then 125, then 25. A cost of zero leaves it at 0.
                    If Stat_TotAcq > 0 Then
                        PercRicavo = Stat_Impo(0) / Stat_TotAcq
                        PercRicavo *= 100
                        PercRicavo -= 100
                        PercRicavo = Arrotonda(PercRicavo)
                    End If
                Catch ex As Exception
                    ' Errors in the cost lookup are swallowed. The columns then get whatever
                    ' values were reached, with 0 or an empty string for the rest.
                    Dim Str As String = ""
                End Try

                ' RowList is non-null here because it was created whenever UC_ListWiew is not
                ' Nothing.
                If UC_ListWiew IsNot Nothing Then
                    RowList.Item("VALTOT") = Arrotonda(Conv(ValTot, VariantType.Double, ""))
                    RowList.Item("VALUNIT") = Arrotonda(Conv(ValUnit, VariantType.Double, ""))
                    RowList.Item("PERCRICAVO") = Arrotonda(Conv(PercRicavo, VariantType.Double, ""))
                    RowList.Item("COMPUSATI") = Conv(Compusati, VariantType.String, "")
                    RowList.Item("COMPUSATI_PERPEZZO") = Conv(CompusatiPerPezzo, VariantType.String, "")
                End If

                If DT IsNot Nothing Then
                    RowTable.Item("VALTOT") = Arrotonda(Conv(ValTot, VariantType.Double, ""))
                    RowTable.Item("VALUNIT") = Arrotonda(Conv(ValUnit, VariantType.Double, ""))
                    RowTable.Item("PERCRICAVO") = Arrotonda(Conv(PercRicavo, VariantType.Double, ""))
                    RowTable.Item("COMPUSATI") = Conv(Compusati, VariantType.String, "")
                    RowTable.Item("COMPUSATI_PERPEZZO") = Conv(CompusatiPerPezzo, VariantType.String, "")
                End If
            End If

            ' Monthly columns MESE1 to MESE12 take slots 11 to 22 of the chosen array, so MESEi
            ' reads slot 10 + i. For example, MESE12 reads slot 22.
            If RiepilogoPerMese Then
                For i As Integer = 12 To 1 Step -1
                    If UC_ListWiew IsNot Nothing Then
                        If StatPerQta Then
                            RowList.Item("MESE" & i) = Arrotonda(Conv(Stat_Qta(10 + i), VariantType.Single, ""))
                        Else
                            RowList.Item("MESE" & i) = Arrotonda(Conv(Stat_Impo(10 + i), VariantType.Double, ""))
                        End If
                    End If
                    If DT IsNot Nothing Then
                        If StatPerQta Then
                            RowTable.Item("MESE" & i) = Arrotonda(Conv(Stat_Qta(10 + i), VariantType.Single, ""))
                        Else
                            RowTable.Item("MESE" & i) = Arrotonda(Conv(Stat_Impo(10 + i), VariantType.Double, ""))
                        End If
                    End If
                Next
            End If

            ' Rows are added only after every column is set. An exception earlier, such as a
            ' missing column, is passed on to the caller by the outer Catch and adds no row at all.
            If UC_ListWiew IsNot Nothing Then
                UC_ListWiew.table.Rows.Add(RowList)
            End If
            If DT IsNot Nothing Then
                DT.Rows.Add(RowTable)
            End If


        Catch ex As Exception
            ' Rethrowing with a bare Throw keeps the original stack trace for the caller.
            Throw
        End Try

    End Sub

#End Region


#Region " ***** Procedure di IMPORTAZIONE e BACKUP *****"


    ''-----------------------------------------------------------------------------------
    '' <summary>
    ''     Rinumera il documento importato da XML
    '' </summary>
    '' <param name="bDeleteDetails">Cancella i dettagli del documento già presente</param>
    ''-----------------------------------------------------------------------------------
    Protected Overrides Sub ImportaXML_PK_SetRenum(bDeleteDetails As Boolean)
        ' Stays 0 only if no number is found or assigned, and in that case no mapping is recorded.
        Dim nNewNum As Long = 0

        '-------------------------------------------------------------------
        '***** Verifica la presenza in archivio dello stesso Record 
        '*****              e sovrascrive se l'utente ha scelto
        '-------------------------------------------------------------------
        Dim nNumEsterno As Long = Conv(DataRow_Salva("TF_NUMERO"), VariantType.Long)
        ' These external identifiers are what recognize an invoice that was already imported.
        Dim nAnnoEsterno As Integer = Conv(DataRow_Salva("TF_ANNO_ES"), VariantType.Long)
        Dim sSerieEsterno As String = Conv(DataRow_Salva("TF_TIPO_ES"), VariantType.String)
        Dim nDocEsterno As Integer = Conv(DataRow_Salva("TF_NUMERO_ES"), VariantType.Long)
        Dim Ext As String = Conv(DataRow_Salva("TF_TIPOEXT_ES"), VariantType.String)
        Dim dDataEsterna As Date = Conv(DataRow_Salva("TF_DATAFAT_ES"), VariantType.Date)

        '***** CERCA il documento esterno
        Dim Sql As String = "SELECT * FROM " & Table
        ' The match uses the external number, date, series and type. BETWEEN with the same date at
        ' both ends amounts to an equality test on the date. Values are formatted by CSQL and
        ' joined into the SQL text.
        Sql &= " WHERE TF_NUMERO_ES = " & CSQL(nDocEsterno, ConvSQL.sqlInteger)
        Sql &= " AND ( TF_DATAFAT_ES BETWEEN " & CSQL(dDataEsterna, ConvSQL.sqlDate) & " AND " & CSQL(dDataEsterna, ConvSQL.sqlDate) & " ) "
        Sql &= " AND TF_TIPO_ES = " & CSQL(sSerieEsterno, ConvSQL.sqlString)
        Sql &= " AND TF_TIPOEXT_ES = " & CSQL(Ext, ConvSQL.sqlString)

        '***** Il doc esterno è già presente, prende il NUMERO numerico del DOC(Etere)
        Dim oDBRead As New DBReader(Nothing, Nothing, Sql)
        ' A match means the invoice was imported before. The import then takes over the existing
        ' internal number, so the save overwrites that record instead of creating a duplicate.
        If oDBRead.Read Then
            nNewNum = CType(Conv(oDBRead.FieldValue("TF_NUMERO"), VariantType.Long), Long)

            '***** Assegna il nuovo numero + il NR di FARITA' al DATAROW di SALVATAGGIO
            DataRow_Salva("TF_NUMERO") = nNewNum

            '***** CANCELLA i DETTAGLI precedenti ......
            If bDeleteDetails Then
                ' Deleting the existing detail rows for that number lets the imported rows replace
                ' them instead of adding to them.
                Dim SqlArr(1) As String
                SqlArr(0) = "DELETE FROM " & Table_Details_Righe & " WHERE DF_NUMERO = " & CSQL(nNewNum, ConvSQL.sqlLong)
                ExecuteSQL_MultipleRows(SqlArr)
            End If

        Else
            '***** Gestisce e riseva il NUMERO di archivio GEA x il movimento MAGA di arrivo
            nNewNum = LeggiScriviTabellaProgressivi("TA_PRGEST", "FA")

            '***** Nuovo documento verr recuperato il puntamento su TA_PRGEST
            DataRow_Salva("TF_NUMERO") = nNewNum
            ' Links to warehouse and accounting movements are cleared, so the new invoice does not
            ' point at movements from the source data.
            DataRow_Salva("TF_RIFMOVMAG") = 0
            DataRow_Salva("TF_RIFMOVCONT") = 0
            DataRow_Salva("TF_RIFMOVCONT2") = 0

        End If
        ' The reader is closed only after both branches have finished using its row. Then the
        ' mapping is added to a Collection keyed by the external number as text, and a second
        ' header with the same external number would make Add raise an error.
        oDBRead.Close()
        oDBRead = Nothing
        '***** Salva il record in un oggetto sempre presente del DataTable che contiene il nuovo PK
        If nNewNum <> 0 Then ImportaXML_collNewPK.Add(nNewNum, CStr(nNumEsterno))

    End Sub


    ''----------------------------------------------------------------------------
    '' <summary>
    ''     recupera l'oggetto DataRow x il salvataggio su DB del nuovo record
    '' </summary>
    ''----------------------------------------------------------------------------
    Protected Overloads Overrides Sub ImportaXML_PK_GetRenum()
        ' Only detail rows are renumbered here, because headers get their number in
        ' ImportaXML_PK_SetRenum. If the old DF_NUMERO has no mapping, the Collection lookup
        ' throws, the empty Catch swallows it, and the row keeps its original number.
        Try
            Select Case DataRow_Salva.Table.TableName
                Case Table_Details_Righe
                    Dim NewNum As Long = CType(Conv(ImportaXML_collNewPK(CStr(DataRow_Salva.Item("DF_NUMERO"))), VariantType.Long), Long)
                    DataRow_Salva("DF_NUMERO") = NewNum
            End Select

        Catch ex As Exception
        End Try
    End Sub


    ''----------------------------------------------------------------------------
    '' <summary>
    ''     Salva su DB tutti i documenti importati
    '' </summary>
    ''----------------------------------------------------------------------------
    Protected Overrides Sub ImportaXML_PK_SalvaTuttiIRecord()
        '-----------------------------------------------------------------------
        '***** Salva su DB TUTTI i Record importati da file
        '-----------------------------------------------------------------------
        Try
            ' Each document is reloaded by its new number before saving. A failing document does
            ' not stop the loop; the first error is raised after the others are saved.
            Dim PrimoErrore As Exception = Nothing
            ' Enumerating the Collection yields the stored items, which are the new internal
            ' numbers, in the order they were added.
            For Each Num As Long In ImportaXML_collNewPK
                Try
                    Dim o As New FatturaClienti(Num)
                    o.Salva()
                Catch exDoc As Exception
                    If PrimoErrore Is Nothing Then PrimoErrore = exDoc
                End Try
            Next
            ' Throwing the saved exception after the loop reports the first failure only after
            ' every other invoice has had its save attempt.
            If PrimoErrore IsNot Nothing Then Throw PrimoErrore
        Catch ex As Exception
            Throw
        End Try
    End Sub


#End Region


#Region " >>>>  Proprietà Pubbliche "

    ''---------------------------------------------------------------------------------------
    ''     Crea un assemblaggio magazzino organizzando i singoli prodotti
    ''---------------------------------------------------------------------------------------
    Public Function CreaAssemblaggioLivello1() As Long
        '***** Prepara la collection corretta x il Vettore di produzione assemblaggio articolo
        Dim cPF As New Collection
        ' The collection is emptied and then filled with the product of each invoice row, in row
        ' order. The description is built from the external series, number and date. The assembly
        ' is dated with the external date and uses this invoice's warehouse and project, and the
        ' function returns the Long result of Documenti_CreaAssemblaggio.
        ClearCollection(cPF)
        For Each Item As FattureCliente_Riga In Me.FattureCliente_Righe
            cPF.Add(Item.Prodotto)
        Next

        '***** Prepara la descri x X assemblaggio magazzino
        Dim Descri As String = "Rif.Fattura N." + Conv(Num_Es.Serie, VariantType.String) + Conv(Num_Es.Numero, VariantType.String) + " del " + Conv(Num_Es.Data, VariantType.String)

        '***** CREA il movimento Assemblaggio 
        Return Documenti_CreaAssemblaggio(Me, Conv(Num_Es.Data, VariantType.Date), Magaz, Descri, Progetto, cPF)

    End Function


    ''---------------------------------------------------------------------------------------
    ''     Genera il file DOCX del documento dal modello indicato e lo apre
    ''---------------------------------------------------------------------------------------
    Public Sub GeneraFileDoc(FileDocTemplate As String)

        Dim NumString As String = Conv(W_Numero, VariantType.String)
        ' The output goes to the archive's DOCUMENTI folder under the document's GED file name
        ' with the extension changed. The replacement is case-sensitive, so only an uppercase
        ' ".PDF" becomes ".DOCX".
        Dim sFile As String = ClsB_Base.GetPath_Archivio("DOCUMENTI") & "\" & Me.GetGEDNomeFile
        sFile = sFile.Replace(".PDF", ".DOCX")
        ' The template is copied to the output path first, so the text replacements are written
        ' into the copy and the template stays untouched.
        ClsB_Base.IOFileCopy(FileDocTemplate, sFile, True)


        Dim GestoreDocumentale_DocXReplaceText As OFFICE_WORD_ReplaceText = Nothing

        ' The invoice's data is refreshed here, before Print builds the replacement collection
        ' from it.
        Me.Valorizza()

        ' Print fills WordCollReplaceText, applied below, from the empty replacement pair passed here.
        MyBase.Print(sModuloStampa, Table_Details_Righe, FattureCliente_Righe, GestoreDocumentale_DocXReplaceText)

        ' Each replacement in WordCollReplaceText is applied to the copied DOCX, which is then
        ' saved.
        ClsB_Base.Reflection.Word_DocX_ReplaceTextAndSave(sFile, WordCollReplaceText)

        ' Passing the file to the shell opens it with whatever program is associated with .docx
        ' files.
        ClsB_Base.ExecuteWinCmd(sFile, "")

    End Sub

#End Region

#Region " ************** Proprieta Dichiarate ************* "


#End Region

End Class
