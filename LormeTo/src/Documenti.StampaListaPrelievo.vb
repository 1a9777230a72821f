' Prints a pick list from document rows and provides helpers for order references, row VAT and the
' names of configured jolly fields. The pick-list printer merges rows that share a location,
' article and lot, sorts them by that key, and lays them out page by page. It draws each page
' heading through a companion routine and a page counter shared with it. The page counter must be
' reset before the first heading is drawn. The other helpers are independent of the printing code
' and swallow their own errors.
Imports ClsB_Base

Partial Public Class Documenti
    Inherits DBClass

#Region "Stampa Dati"

    ''' <summary>
    ''' Builds the list in two passes: the first merges the input rows into a keyed collection, and
    ''' the second walks the sorted keys and draws one block per merged row. The printed output is
    ''' always finished, even if an error stops the row loop.
    ''' </summary>
    Public Sub StampaListaPrelievo(ByVal DescStampa As String, ByVal ListaArticoli As Collection, Optional ByVal PDF As Boolean = False, Optional ByVal PDF_FileName As String = "", Optional ByVal PDF_ViewFile As Boolean = True)
        Dim Desc_Avviso As String = Traduci("Sarà stampata la Lista di Prelievo ordinata per ubicazione", GlobalLanguage.ITA, True, True, False) & ControlChars.NewLine
        ' A Nothing result means there is nothing to print to, so the method leaves before any
        ' page or log is created.
        PrinterOffice = Stampa_DbClassSetPrinter(Printer.TypePrint.Bottom, PDF, PDF_FileName, PDF_ViewFile, "ASK", Desc_Avviso, False)
        If PrinterOffice Is Nothing Then Exit Sub
        PrinterOffice.PDoc.DocumentName = Traduci("Stampa Lista di Prelievo", GlobalLanguage.ITA, True, True, False)

        Dim ClsLog As Log
        Dim ErrStampa As Exception = Nothing
        Try

            Dim NewListaArticoli As New Collection

            Dim ArrayUbicazioni As New ArrayList            ' Ubicazione + Art
            Dim ArrayStringa As String = ""                 ' Ubicazione + Art
            Dim ClsDoc_Riga As Documenti_Riga
            For Each ClsDoc_Riga In ListaArticoli

                ' Rows with no article or a zero quantity are dropped. Because And does not
                ' short-circuit, both conversions run for every row.
                If Conv(ClsDoc_Riga.Art, VariantType.String, "") <> "" _
                    And Conv(ClsDoc_Riga.Qta.Qta, VariantType.Single, "") <> 0 Then
                    Dim rArt As String = Conv(ClsDoc_Riga.Art, VariantType.String, "")
                    Dim rQta As Single = Conv(ClsDoc_Riga.Qta.Qta, VariantType.Single, "")
                    Dim rLotto As String = Conv(ClsDoc_Riga.Lotto, VariantType.String, "")

                    Dim CProd As MagaRead = Gea.GetMagaRead(rArt)
                    Dim rUbica As String = Conv(CProd.Ubicazione, VariantType.String, "")
                    If Conv(ClsDoc_Riga.DescrArt, VariantType.String, "") = "" Then ClsDoc_Riga.DescrArt = Conv(CProd.Descri, VariantType.String, "")

                    ' The key puts the location first, so sorting the keys orders the list by
                    ' location, then by article, then by lot. For example, location A01, article X
                    ' and no lot give "A01;X;".
                    ArrayStringa = rUbica & ";" & rArt & ";" & rLotto
                    ' A VB Collection has no replace, so a repeated key is merged by summing the
                    ' quantities into the current row, removing the stored row and adding the
                    ' current one back. VB Collection keys compare without regard to case.
                    If NewListaArticoli.Contains(ArrayStringa) Then
                        Dim OldDoc_Riga As Documenti_Riga = CType(NewListaArticoli.Item(ArrayStringa), Documenti_Riga)
                        ClsDoc_Riga.Qta = Gea.GEAQTA_Somma(ClsDoc_Riga.Qta, OldDoc_Riga.Qta)
                        NewListaArticoli.Remove(ArrayStringa)
                        NewListaArticoli.Add(ClsDoc_Riga, ArrayStringa)
                    Else
                        NewListaArticoli.Add(ClsDoc_Riga, ArrayStringa)
                        ' A key is added to the sort list only when it is first seen, so each
                        ' merged row is printed exactly once.
                        ArrayUbicazioni.Add(ArrayStringa)
                    End If

                End If

            Next

            ArrayUbicazioni.Sort()

            ' YY is the vertical position on the page. The limit is checked before each row is
            ' drawn, so a row that starts below the limit can still run past it.
            Dim YY As Single = 0
            Dim LimitePagina As Single = 25

            ' The counter is shared with the heading routine, which increments it, so this reset
            ' makes the first page "Pag.1".
            StampaListaPrelievo_Intestazione_NPag = 0
            StampaListaPrelievo_Intestazione(DescStampa, PrinterOffice)

            ' The heading occupies the area down to 2.4. The first row is drawn at 2.3 + 0.5 =
            ' 2.8.
            YY = 2.3

            For Each ArrayStringa In ArrayUbicazioni

                ' Indexing by key retrieves the merged row, so its quantity already includes any
                ' duplicates.
                ClsDoc_Riga = NewListaArticoli.Item(ArrayStringa)

                If YY > LimitePagina Then
                    PrinterOffice.AddAfterPage()
                    StampaListaPrelievo_Intestazione(DescStampa, PrinterOffice)
                    YY = 2.3
                End If

                ' The location is read back from the key rather than from the row.
                Dim rUbicazione As String = Conv(CampoMemoRigaColonna(ArrayStringa, 1, 1, ";"), VariantType.String, "")
                Dim rArt As String = Conv(ClsDoc_Riga.Art, VariantType.String, "")
                Dim rDescrArt As String = Conv(ClsDoc_Riga.DescrArt, VariantType.String, "")
                Dim rQta As Single = Conv(ClsDoc_Riga.Qta.Qta, VariantType.Single, "")
                Dim rQta_TC As String = Conv(ClsDoc_Riga.Qta.Qta_TC, VariantType.String, "")
                Dim rUnMis As String = Conv(ClsDoc_Riga.Qta.UnMis, VariantType.String, "")
                Dim rLotto As String = Conv(ClsDoc_Riga.Lotto, VariantType.String, "")
                Dim rQContenitore As Integer = Conv(ClsDoc_Riga.QtaContenitore1, VariantType.Integer, "")

                YY += 0.5

                PrinterOffice.AddText(Conv(rUbicazione, VariantType.String, ""), 1, YY, , , "Arial", 10)
                PrinterOffice.AddText(Conv(rArt & " - " & rDescrArt, VariantType.String, ""), 4, YY, , , "Arial", 10)
                PrinterOffice.AddText(Conv(rUnMis, VariantType.String, ""), 17, YY + 0.15, , , "Arial", 6)
                PrinterOffice.AddText(Conv(rQta, VariantType.String, ""), 17.5, YY, , , "Arial", 10)

                ' A second, smaller line is added only when a lot or a container quantity exists.
                ' It moves YY down by 0.4 so that line sits under the article text.
                If Conv(rLotto, VariantType.String, "") <> "" _
                    Or Conv(rQContenitore, VariantType.Integer, "") <> 0 Then

                    YY += 0.4

                    If Conv(rLotto, VariantType.String, "") <> "" Then
                        PrinterOffice.AddText(Traduci("Lotto", GlobalLanguage.ITA, True, True, False) + " : " + Conv(rLotto, VariantType.String, ""), 4, YY, , , "Arial", 8)
                    End If

                    If Conv(rQContenitore, VariantType.Integer, "") <> 0 Then
                        PrinterOffice.AddText("( " + Traduci(Gea.GetGBL_CONTENITORE(1, ""), GlobalLanguage.ITA, True, True, False) + " : " + Conv(rQContenitore, VariantType.String, "") + " )", 17, YY, , , "Arial", 8)
                    End If

                End If

                ' When the size/colour grid is enabled, the page limit drops to 23 to leave room
                ' for the grid lines. It stays at 23 for the rest of the print, while the checks
                ' made before the first row used 25.
                If Gea.GetGBL_TAGLIECOLORI = True _
                    And Gea.GetGBL_TAGLIECOLORI_COD1044 = False Then
                    LimitePagina = 23
                    Dim CArt As Maga = New Maga(rArt, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                    Dim GrigliaTC As String = CArt.GetGriglia_TC(Conv(rQta_TC, VariantType.String, ""))
                    If GrigliaTC <> "" Then
                        Dim AL_GrigliaTC As ArrayList = ConvMemoToArrayList(GrigliaTC)
                        Dim rGrigliaTC As String = ""
                        For Each rGrigliaTC In AL_GrigliaTC
                            If Conv(rGrigliaTC, VariantType.String, "") <> "" Then
                                YY += 0.4
                                ' A fixed-width font keeps the grid columns of each line aligned.
                                PrinterOffice.AddText(Conv(rGrigliaTC, VariantType.String, ""), 4, YY, , , "Courier New", 8)
                            End If
                        Next
                    End If
                End If

                ' For a row with no lot, container or grid, YY goes from 2.3 to 2.8 and then to
                ' 2.9, and the separator is drawn at 3.28.
                YY += 0.1

                PrinterOffice.AddLine(1, YY + 0.38, 19.8, YY + 0.38)

            Next

        Catch ex As Exception
            ' Any error ends the row loop. The pages built so far are still printed and the log is
            ' still written, then the error is shown.
            Dim AA As String = ""
            ErrStampa = ex
        End Try

        ' This closes the last page whether the loop finished or was stopped by an error, so the
        ' partial list still prints.
        PrinterOffice.AddAfterPage()

        Stampa_DbClassEseguiStampa(PrinterOffice, False, True, False, True)

        ' The log entry is created after printing and regardless of errors.
        ClsLog = New Log("Lista Di Prelievo", 5, "", #1/1/1900#, "")

        ' The error message is shown only after the pages have been printed.
        If ErrStampa IsNot Nothing Then Messaggio("Lista di Prelievo incompleta" & vbCrLf & ErrStampa.Message)

    End Sub

    ''' <summary>
    ''' Draws one page heading: the title, the page number and the frame, plus column titles at x =
    ''' 1, 4 and 17, which match the columns of the rows. It increments the shared page counter
    ''' first, so the caller must reset the counter before the first page.
    ''' </summary>
    Private Sub StampaListaPrelievo_Intestazione(ByVal DescStampa As String, ByVal PrinterOffice As Object)
        StampaListaPrelievo_Intestazione_NPag = StampaListaPrelievo_Intestazione_NPag + 1
        PrinterOffice.AddText(DescStampa, 1, 1, , , "Arial", 12)
        PrinterOffice.AddText("Pag." & StampaListaPrelievo_Intestazione_NPag, 19, 1, , , "Arial", 8)
        PrinterOffice.AddRect(1, 2.2, 19.8, 26.8)
        PrinterOffice.AddText(Traduci("Ubicazione", GlobalLanguage.ITA, True, True, False), 1, 2.4, , , "Arial", 8)
        PrinterOffice.AddText(Traduci("Articolo", GlobalLanguage.ITA, True, True, False), 4, 2.4, , , "Arial", 8)
        PrinterOffice.AddText(Traduci("Quantità", GlobalLanguage.ITA, True, True, False), 17, 2.4, , , "Arial", 8)
    End Sub

#End Region

#Region "Funzioni 'Generiche'"

    ''' <summary>
    ''' Starts from a placeholder and replaces it when the order has a nonzero number. Quotes of the
    ''' configured quote type get "Rif.Ns.Offerta" instead of "Rif.Ns.Ord.". The customer reference
    ''' is then appended. For example, number 45 with Vs.Rif. ABC gives "Rif.Ns.Ord.45/&lt;anno&gt;
    ''' (Vs.Rif.ABC)".
    ''' </summary>
    Public Function getDescrizioneRifOrdine(ByVal ClsOrdine As OrdineClienti) As String
        getDescrizioneRifOrdine = "Rif.Ord. _____"
        Try
            If Conv(ClsOrdine.Num_Es.Numero, VariantType.Long, "") <> 0 Then
                getDescrizioneRifOrdine = "Rif.Ns.Ord." + Conv(ClsOrdine.Num_Es.Numero, VariantType.String, "") + "/" + Conv(ClsOrdine.Num_Es.Anno, VariantType.String, "")
                If ClsOrdine.TipoDocumento = Gea.GetGBL_TIPOORDINE_PREVENTIVOCLIENTI() Then
                    getDescrizioneRifOrdine = "Rif.Ns.Offerta " + Conv(ClsOrdine.Num_Es.Numero, VariantType.String, "") + "/" + Conv(ClsOrdine.Num_Es.Anno, VariantType.String, "")
                End If
            End If
            If Conv(ClsOrdine.VsRif, VariantType.String, "") <> "" Then
                getDescrizioneRifOrdine = getDescrizioneRifOrdine + " (Vs.Rif." + Conv(ClsOrdine.VsRif, VariantType.String, "") + ")"
            End If
            ' When the uppercased company name contains this text and J1 is filled, the whole
            ' reference built so far is replaced by the production-order reference.
            If InStr(UCase(COMPANY_NAME), "ESEMPIO S") > 0 Then
                If Conv(ClsOrdine.Jolly.J1, VariantType.String, "") <> "" Then
                    getDescrizioneRifOrdine = "Rif.Ord.Prod. " + Conv(ClsOrdine.Jolly.J1, VariantType.String, "")
                End If
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Returns the row's own VAT when it has a percentage or an exemption. Otherwise it returns the
    ''' header VAT if the header has either. If neither has one, it takes the VAT data from the
    ''' article record. The row amount itself is never touched here.
    ''' </summary>
    Public Function CalcolaIVAdaRigaDocImportato(ByVal iDoc_Riga As Documenti_Riga,
                                                 ByVal iDoc_IVATestata As GEA_IVA) As GEA_IVA
        Dim RitIVA As GEA_IVA = iDoc_Riga.Iva
        Try
            ' Il CalcImporto NON deve essere modificato
            ' La   IVA   sí, x allinearla a quella dell'Articolo
            If Conv(iDoc_Riga.Iva.PercIVA, VariantType.Integer, "") = 0 _
                And Conv(iDoc_Riga.Iva.Esenz, VariantType.String, "") = "" Then
                If Conv(iDoc_IVATestata.PercIVA, VariantType.Integer, "") <> 0 _
                    Or Conv(iDoc_IVATestata.Esenz, VariantType.String, "") <> "" Then
                    RitIVA = iDoc_IVATestata
                Else
                    ' No IVA Testata : provo con l'IVA Articolo
                    Dim iProd As New MagaRead(iDoc_Riga.Art, "*", 0)
                    RitIVA.PercIVA = iProd.IVA
                    RitIVA.Esenz = iProd.Esenz
                    If iDoc_IVATestata.PercIVA <> 0 Then
                        If Conv(RitIVA.Esenz, VariantType.Empty, "") = "" Then
                            If RitIVA.PercIVA = 0 _
                                Or RitIVA.PercIVA > iDoc_IVATestata.PercIVA Then
                                RitIVA.PercIVA = iDoc_IVATestata.PercIVA
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
        ' If an exception is swallowed above, the value assigned up to that point is returned.
        Return RitIVA
    End Function

#End Region

#Region "GEA Jolly"

    ''' <summary>
    ''' Appends to the caller's list, without clearing it, the field name prefix &amp; "_MA_JOLLYn"
    ''' for each slot n from 1 to 10 that has a configured value. Slots without a value are skipped,
    ''' so the numbers in the list can have gaps. For example, with only slots 1 and 3 set and the
    ''' prefix RD, it adds RD_MA_JOLLY1 and RD_MA_JOLLY3.
    ''' </summary>
    Friend Sub GetSoloCampi_Righe_Jolly(ByRef AL_Elenco As ArrayList, _
                                        ByVal iPrefissoNomeCampo As String)

        Dim JolNomeCampo As String = ""

        If Gea.GetGBL_MAJOLLY(1, False) <> "" Then
            JolNomeCampo = iPrefissoNomeCampo & "_MA_JOLLY1"
            AL_Elenco.Add(JolNomeCampo)
        End If
        If Gea.GetGBL_MAJOLLY(2, False) <> "" Then
            JolNomeCampo = iPrefissoNomeCampo & "_MA_JOLLY2"
            AL_Elenco.Add(JolNomeCampo)
        End If
        If Gea.GetGBL_MAJOLLY(3, False) <> "" Then
            JolNomeCampo = iPrefissoNomeCampo & "_MA_JOLLY3"
            AL_Elenco.Add(JolNomeCampo)
        End If
        If Gea.GetGBL_MAJOLLY(4, False) <> "" Then
            JolNomeCampo = iPrefissoNomeCampo & "_MA_JOLLY4"
            AL_Elenco.Add(JolNomeCampo)
        End If
        If Gea.GetGBL_MAJOLLY(5, False) <> "" Then
            JolNomeCampo = iPrefissoNomeCampo & "_MA_JOLLY5"
            AL_Elenco.Add(JolNomeCampo)
        End If
        If Gea.GetGBL_MAJOLLY(6, False) <> "" Then
            JolNomeCampo = iPrefissoNomeCampo & "_MA_JOLLY6"
            AL_Elenco.Add(JolNomeCampo)
        End If
        If Gea.GetGBL_MAJOLLY(7, False) <> "" Then
            JolNomeCampo = iPrefissoNomeCampo & "_MA_JOLLY7"
            AL_Elenco.Add(JolNomeCampo)
        End If
        If Gea.GetGBL_MAJOLLY(8, False) <> "" Then
            JolNomeCampo = iPrefissoNomeCampo & "_MA_JOLLY8"
            AL_Elenco.Add(JolNomeCampo)
        End If
        If Gea.GetGBL_MAJOLLY(9, False) <> "" Then
            JolNomeCampo = iPrefissoNomeCampo & "_MA_JOLLY9"
            AL_Elenco.Add(JolNomeCampo)
        End If
        If Gea.GetGBL_MAJOLLY(10, False) <> "" Then
            JolNomeCampo = iPrefissoNomeCampo & "_MA_JOLLY10"
            AL_Elenco.Add(JolNomeCampo)
        End If
    End Sub

#End Region

    ''' <summary>Struttura dati per il DTS Importazione di Documenti x Registro delle Vendite Bio</summary>
    Public Structure StampaRegistroBio_Riga
        Public TipoDoc As String                ' FT1
        Public NumInt As Long                   ' NumInt_Docum da: DOCUMENTI
        Public ProgrInt As Integer              ' ProgrInt_Rigdoc da: RIGDOC (Non c'è nel campo RAGGRUPPAMENTO, x cui quello che c'è non è ProgrInt ...)
        Public CliSped As String                ' rSottoConto
        Public RagSoc As String                 ' RagSoc.Anagra / Descrizione_Anagrafica
        Public Indi As String                   ' CompletoIndirizzo (Indirizzo1 + CAP + Citta' + (Provincia))
        Public PIVA As String                   ' Partita IVA
        Public Prodotto As Documenti_Riga
        Public Famiglia As String               ' campo CODICE_CATEGORIA nel Clienti
        Public Num_Es As GEA_Numero_Esterno

        ''' <summary>
        ''' Resets every field, including the nested row and external number through their own
        ''' SetDefault, so a reused value carries nothing over from an earlier row.
        ''' </summary>
        Public Sub SetDefault()
            TipoDoc = ""
            NumInt = 0
            ProgrInt = 0
            CliSped = ""
            RagSoc = ""
            Indi = ""
            PIVA = ""
            Prodotto.SetDefault()
            Famiglia = ""
            Num_Es.SetDefault()
        End Sub
    End Structure

End Class
