' The window records goods received against open supplier orders and then loads them into stock.
' On load it wires the menu bar and list events, sets a whole-year delivery-date filter and runs a
' search. The search fills the upper list with order lines that are not yet fully delivered.
' Picking a line, or pressing Enter on an article code, asks for the received quantity (through a
' size/colour grid when that mode is on) and appends a row to the lower list; articles with no
' open order line are added with order number 0. Confirming prints labels, writes one stock
' movement, adds the received quantities to the order lines, then clears the lower list and
' searches again.
Imports System.Data.SqlClient
Imports System.Windows
Imports ClsB_Base
Imports LormeTo
Imports GarroNor
Imports ClsB_BaseUC

Public Class GoodsReceiptWindow

    ''' <summary>
    ''' Size and colour lists for the article last passed to GetEleTC, read by the grid dialog right
    ''' after. When the article has none, a one-element placeholder is stored at index 1 and index 0
    ''' is left unset.
    ''' </summary>
    Private EleTag() As String
    Private EleCol() As String
    ''' <summary>
    ''' Caption for the size/colour grid, set by GetEleTC to "Cod." plus the article code;
    ''' InserisceRigaSenzaOrdine passes its own caption instead.
    ''' </summary>
    Private DescrizGriglia As String

    ''' <summary>
    ''' The link tables and date pickers are set up before Ricerca runs because the search query
    ''' reads them.
    ''' </summary>
    Private Sub PDA31_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        GlobalF35.SetWindow(Me, "Ricezione Merce", True, True)

        geaform.VerificaCodiceIdentificazione()

        VENDOR_SITE_HELP_PAGETOVIEW = "PDA31"

        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "Carica Magazzino")
        ' FGo runs the stock load; FExit can cancel the close by setting AbortExit on the menu
        ' bar.
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        AddHandler UC_MenuBar.FExit, AddressOf FExit
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click
        ' Enter in the article code field searches and may pick or insert a line directly, see
        ' PressKeyOnCodArt.
        AddHandler LinkTableArticolo.PressKeyOnCod, AddressOf PressKeyOnCodArt

        Dim d As Date

        d = UltimoDelMese(Month(Now), Year(Now))

        ' The default delivery-date filter spans 1 January to 31 December of the current year,
        ' built as day/month strings and converted by Conv.
        DateTimeDaDataCons.DateValue = [Global].Conv("01/01/" & Year(Now).ToString, VariantType.Date)
        DateTimeADataCons.DateValue = [Global].Conv("31/12/" & Year(Now).ToString, VariantType.Date)

        Call ALRINO.SetLinkTables(LinkTableCliFor, GEA_SetLinkTable.Anag, "Fornitore")
        Call ALRINO.SetLinkTables(LinkTableArticolo, GEA_SetLinkTable.Magaz, "")
        ' Label printing starts enabled, so each received row asks for as many labels as its
        ' received quantity unless the box is unticked.
        CheckBoxStaEtich.IsChecked = True

        CreaBarraMenu()

        CreaGridSelezionati()

        Ricerca()

    End Sub

    ''' <summary>
    ''' Builds the lower list that collects received lines. Columns of width 0 are hidden carriers
    ''' (order number, line position, size/colour strings, cost) that CaricoMagazzino reads back
    ''' when it writes the movement and updates the orders.
    ''' </summary>
    Public Sub CreaGridSelezionati()

        UC_ListWiew_Ricevuti.SetControl(Nothing, False, True, "AllowInsDel", "CTRL", Nothing, 24)
        UC_ListWiew_Ricevuti.AllowSort = False

        UC_ListWiew_Ricevuti.AddColumn("PK_NUMERO", 0, "Numero", GetType(Long), True, "", Nothing, Nothing, "", True)
        UC_ListWiew_Ricevuti.AddColumn("PK_PROGR", 0, "Progr.", GetType(Integer), True, "", Nothing, Nothing, "", True)
        UC_ListWiew_Ricevuti.AddColumn("CODART", 100, "Cod.", GetType(String), True, "", Nothing, Nothing, "", True)
        UC_ListWiew_Ricevuti.AddColumn("DESCRART", 170, "Articolo", GetType(String), True, "", Nothing, Nothing, "", True)
        ' The variant column is hidden (width 0) unless variants are enabled, in which case it is
        ' 40 wide.
        Dim VW As Integer = 0
        If GBL_VARIANTI = True Then
            VW = 40
        End If
        UC_ListWiew_Ricevuti.AddColumn("VAR", VW, "Variante", GetType(String), True, "", Nothing, Nothing, "", True)

        UC_ListWiew_Ricevuti.AddColumn("QTA_RIC", 60, "Qta Ricevuta", GetType(Single), True, "", Nothing, Nothing, "", True)
        ' The TC columns hold the size/colour breakdown as a string that matches the plain
        ' quantity beside it.
        UC_ListWiew_Ricevuti.AddColumn("QTA_RIC_TC", 0, "Qta Ricevuta TC", GetType(String), True, "", Nothing, Nothing, "", True)
        UC_ListWiew_Ricevuti.AddColumn("QTA_STETIC", 60, "Etichette Da Stampare", GetType(Single), True, "", Nothing, Nothing, "", True)
        UC_ListWiew_Ricevuti.AddColumn("QTA_STETIC_TC", 0, "Etichette Da Stampare TC", GetType(String), True, "", Nothing, Nothing, "", True)
        ' Cost stays hidden but becomes the unit cost on each stock movement line.
        UC_ListWiew_Ricevuti.AddColumn("COSTO", 0, "Costo", GetType(Double), True, "", Nothing, Nothing, [Global].GetGBL_FORMAT_DOUBLE_S(), True)

        UC_ListWiew_Ricevuti.table.Rows.Clear()


    End Sub

    Public Sub CreaBarraMenu()

        Dim Item As Controls.MenuItem

        Item = GlobalF35.Wpf_SetMenuItem("Ricerca", AddressOf Ricerca)
        UC_MenuBar.AddMenu(Item)

        Item = GlobalF35.Wpf_SetMenuItem("Pulisci", AddressOf Pulisci)
        UC_MenuBar.AddMenu(Item)

    End Sub

    ''' <summary>
    ''' Leaving with an empty lower list needs no confirmation. Otherwise the question defaults to
    ''' No, and any answer but Yes sets AbortExit so the window stays open.
    ''' </summary>
    Public Sub FExit()

        If UC_ListWiew_Ricevuti.table.Rows.Count = 0 Then
            Exit Sub
        End If

        If GlobalF35.Wpf_MessageBox("Si vuole uscire senza salvare ?", Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False) <> Forms.DialogResult.Yes Then
            UC_MenuBar.AbortExit = True
        End If

    End Sub

    ''' <summary>
    ''' The optional parameters are ignored; the signature matches the menu bar event, and the call
    ''' goes straight to the stock load.
    ''' </summary>
    Public Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)

        CaricoMagazzino()

    End Sub

    ''' <summary>
    ''' Builds the query text with DBCreaJoin and an appended WHERE clause, redefines the upper list
    ''' columns, then adds one row per open order line. A row that fails to convert is skipped. An
    ''' error in the query or reader ends the fill with whatever rows are already added.
    ''' </summary>
    Public Sub CaricaDataGridDaRicevere()

        Dim Query As String
        Dim CliFor As String
        Dim i As Integer
        Dim Condizione As String
        Dim RigheTag() As String
        Dim T1 As String
        Dim T2 As String
        Dim T3 As String
        Dim T4 As String
        Dim DsGrid1 As DataSet
        Dim ValArt As String
        Dim T5 As String
        Dim Da As String
        Dim A As String
        Dim SQL_DO_DATAPCONS As String
        Try

            Query = "Carico Magazzino da Ordini"

            i = 0
            T1 = "OR_DETTAGLIO"

            ' Joins order detail to its header and to the article master, so each row carries
            ' supplier, order number and the article location.
            T1 = DBCreaJoin(T1, "OR_TESTATA", "OR_DETTAGLIO.DO_NUMERO = OR_TESTATA.TO_NUMERO")
            T1 = DBCreaJoin(T1, "MA_ANAG", "OR_DETTAGLIO.DO_ART = MA_ANAG.MA_COD")

            T2 = ""
            ' Only orders of the configured supplier-order type, and only lines whose delivered
            ' quantity is still below the ordered quantity.
            T2 = T2 & " WHERE TO_TIPO = " & DBFunct.CSQL(GBL_TIPOORDINE_ORDFOR, ConvSQL.CHAR_CV, False)
            T2 = T2 & " AND DO_QTACONS < DO_QTA "

            ' BETWEEN includes both ends of the planned delivery date range.
            T2 = T2 & " AND DO_DATAPCONS BETWEEN " & DBFunct.CSQL([Global].Conv(DateTimeDaDataCons.DateValue, VariantType.Date), ConvSQL.DBData)
            T2 = T2 & " AND " & DBFunct.CSQL([Global].Conv(DateTimeADataCons.DateValue, VariantType.Date), ConvSQL.DBData)

            ' Order number filter: only "from" filled gives an exact match on the external number,
            ' both filled give an inclusive range, and only "to" filled applies no number filter.
            If [Global].Conv(txtDaNumero.Text, VariantType.String) <> "" And [Global].Conv(txtANumero.Text, VariantType.String) = "" Then
                T2 = T2 & " AND TO_NUMERO_ES = " & DBFunct.CSQL([Global].Conv(txtDaNumero.Text, VariantType.String), ConvSQL.Numerico)
            End If

            If [Global].Conv(txtDaNumero.Text, VariantType.String) <> "" And [Global].Conv(txtANumero.Text, VariantType.String) <> "" Then
                T2 = T2 & " AND TO_NUMERO_ES BETWEEN " & DBFunct.CSQL([Global].Conv(txtDaNumero.Text, VariantType.String), ConvSQL.Numerico)
                T2 = T2 & " AND " & DBFunct.CSQL([Global].Conv(txtANumero.Text, VariantType.String), ConvSQL.Numerico)
            End If

            ValArt = LinkTableArticolo.TxtCod.Text
            If ValArt <> "" Then
                T2 = T2 & " AND DO_ART = " & DBFunct.CSQL(ValArt, ConvSQL.CHAR_CV)
            End If

            ' A supplier code takes precedence. When it is empty, the typed description is matched
            ' with LIKE against the company name instead.
            CliFor = LinkTableCliFor.TxtCod.Text
            If CliFor <> "" Then
                T2 = T2 & " AND TO_CLIFAT = " & DBFunct.CSQL(CliFor, ConvSQL.CHAR_CV)
            Else
                ValArt = LinkTableCliFor.TxtDesc.Text
                If ValArt <> "" Then
                    T2 = T2 & " AND TO_RAGSOC LIKE " & DBFunct.CSQL(ValArt, ConvSQL.CHAR_CV, True)
                End If
            End If

            ' Newest orders first, and within the same date the higher external number first.
            T2 = T2 & " ORDER BY TO_DATAORD DESC"
            T2 = T2 & ", TO_NUMERO_ES DESC"

            T1 = "SELECT OR_DETTAGLIO.*, OR_TESTATA.*, MA_ANAG.MA_UBICAZIONE FROM " & T1
            T1 = T1 & T2

            'Grid
            '---------------------------------------
            UC_ListWiew.SetControl(Nothing, False)

            UC_ListWiew.AddColumn("PK_NUMERO", 0, "Numero", GetType(Long), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("PK_PROGR", 0, "Progr.", GetType(Integer), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("CODART", 70, "Cod.", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("DESCRART", 220, "Articolo", GetType(String), True, "", Nothing, Nothing, "", True)
            Dim VW As Integer = 0
            If GBL_VARIANTI = True Then
                VW = 40
            End If
            UC_ListWiew.AddColumn("VAR", VW, "Variante", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("DATACONS", 0, "Data Consegna", GetType(Date), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("QTA", 60, "Quantità", GetType(Single), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("QTA_TC", 0, "Quantità TC", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("COSTO", 0, "Costo", GetType(Double), True, "", Nothing, Nothing, [Global].GetGBL_FORMAT_DOUBLE_S(), True)
            UC_ListWiew.AddColumn("UBICAZIONE", 150, "Ubicazione", GetType(String), True, "", Nothing, Nothing, "", True)

            '---------------------------------------

            Dim r As DBReader
            Dim NewRow As DataRow
            Dim DataCons As Date
            Dim Qta As Single
            Dim QtaTC As String = ""
            Dim Costo As Double = 0.0
            Dim newPrezzo As GEA_Prezzi

            r = New DBReader(, , T1)

            While r.Read

                Try

                    ' DoEvents keeps the window responsive while a long result set is read.
                    DoEvents()

                    DataCons = [Global].Conv(r.FieldValue("DO_DATAPCONS"), VariantType.Date)
                    ' The remaining quantity is what the list offers. For example, an ordered 10
                    ' with 4 already delivered gives 6; the size/colour string is reduced the same
                    ' way by GEAQTA_Sottrae.
                    Qta = [Global].Conv(r.FieldValue("DO_QTA"), VariantType.Single) - [Global].Conv(r.FieldValue("DO_QTACONS"), VariantType.Single)
                    QtaTC = Gea.GEAQTA_Sottrae([Global].Conv(r.FieldValue("DO_QTA_TC"), VariantType.String), [Global].Conv(r.FieldValue("DO_QTACONS_TC"), VariantType.String))

                    ' The cost is reset per row so a pricing failure below cannot carry the
                    ' previous row's cost forward.
                    Costo = 0.0

                    Try

                        newPrezzo = New GEA_Prezzi

                        ' The cost is first computed from the order line price and its three
                        ' discounts. Only when that gives 0 does it fall back to the purchase
                        ' price list for supplier, article and variant in GBL_EURO. When the
                        ' search filtered by supplier name only, that key's supplier code is
                        ' empty.
                        newPrezzo.Prezzo = [Global].Conv(r.FieldValue("DO_PREZZO"), VariantType.Double)

                        newPrezzo.Sc1 = [Global].Conv(r.FieldValue("DO_SC1"), VariantType.Single)
                        newPrezzo.Sc2 = [Global].Conv(r.FieldValue("DO_SC2"), VariantType.Single)
                        newPrezzo.Sc3 = [Global].Conv(r.FieldValue("DO_SC3"), VariantType.Single)

                        Costo = Gea.CalcolaImporto(newPrezzo)

                        If Costo = 0 Then

                            Dim newListino As New Listino(New Listino_Chiave With {.Tipo = GEA_TipoListino.Acquisti, _
                                                                       .CliFor = [Global].Conv(LinkTableCliFor.TxtCod.Text, VariantType.String), _
                                                                       .CodArt = [Global].Conv(r.FieldValue("DO_ART"), VariantType.String), _
                                                                       .Var = [Global].Conv(r.FieldValue("DO_VAR"), VariantType.String), _
                                                                       .Valuta = GBL_EURO})

                            Costo = Gea.CalcolaImporto(newListino.Pre)

                        End If

                    Catch ex As System.Exception

                    End Try

                    ' A pricing error is swallowed, so the row is still added with cost 0.
                    NewRow = UC_ListWiew.table.NewRow

                    NewRow("PK_NUMERO") = Conv(r.FieldValue("DO_NUMERO"), VariantType.Long)
                    NewRow("PK_PROGR") = Conv(r.FieldValue("DO_PROGR"), VariantType.Integer)
                    NewRow("CODART") = Conv(r.FieldValue("DO_ART"), VariantType.String)
                    NewRow("DESCRART") = Conv(r.FieldValue("DO_DESCRART"), VariantType.String)
                    NewRow("VAR") = Conv(r.FieldValue("DO_VAR"), VariantType.String)
                    NewRow("DATACONS") = Conv(DataCons, VariantType.Date)
                    NewRow("QTA") = Conv(Qta, VariantType.Single)
                    NewRow("QTA_TC") = Conv(QtaTC, VariantType.String)

                    ' With size/colour mode off, the TC column receives the plain remaining
                    ' quantity rather than the subtracted string.
                    If GBL_TAGLIECOLORI = False Then
                        NewRow("QTA_TC") = Conv(Qta, VariantType.Single)
                    End If

                    NewRow("COSTO") = Conv(Costo, VariantType.Double)

                    NewRow("UBICAZIONE") = Conv(r.FieldValue("MA_UBICAZIONE"), VariantType.String)

                    UC_ListWiew.table.Rows.Add(NewRow)

                Catch ex As System.Exception

                End Try

            End While

            r.Close()
            r = Nothing

        Catch ex As System.Exception

        End Try

    End Sub


    ''' <summary>
    ''' Offers the remaining quantity for editing, and an entered 0 aborts. In size/colour mode, if
    ''' the user changes the quantity, the grid opens prefilled so the breakdown can be matched. For
    ''' example, remaining 6 kept as 6 reuses the order's breakdown, while 4 opens the grid. The
    ''' grid's result is read from GBL_WQTA and GBL_WQTA_TC after ShowDialog returns.
    ''' </summary>
    Public Sub LV_Selection_Click(ByVal DRV As DataRowView)

        Dim NumDO As Long
        Dim ProgrDO As Integer
        Dim CodArt As String
        Dim Qta As Single
        Dim QtaTC As String
        Dim NewRow As DataRow
        Dim i As Integer
        Dim RigheTag As String
        Dim Messaggio As String
        Dim GV1 As GrigliaTC1


        NumDO = [Global].Conv(DRV("PK_NUMERO"), VariantType.Long)
        ProgrDO = [Global].Conv(DRV("PK_PROGR"), VariantType.Integer)
        CodArt = [Global].Conv(DRV("CODART"), VariantType.String)
        Qta = [Global].Conv(DRV("QTA"), VariantType.Single)
        QtaTC = [Global].Conv(DRV("QTA_TC"), VariantType.String)


        Qta = [Global].Conv(GlobalF35.Wpf_InputBox("Quantità Ricevuta", , Qta), VariantType.Single)

        If Qta = 0 Then Exit Sub

        If GBL_TAGLIECOLORI And Qta <> [Global].Conv(DRV("QTA"), VariantType.Single) Then

            Call GetEleTC(CodArt)

            GV1 = New GrigliaTC1

            Call GV1.SetTaglieColori(Qta, QtaTC, Me.EleTag, Me.EleCol, Me.DescrizGriglia)

            GV1.ShowDialog()

            Qta = CSng(GBL_WQTA)
            QtaTC = GBL_WQTA_TC

        End If

        ' Selecting the same order line again appends another row, and CaricoMagazzino then adds
        ' both quantities to that line.
        NewRow = UC_ListWiew_Ricevuti.table.NewRow

        NewRow("PK_NUMERO") = NumDO
        NewRow("PK_PROGR") = ProgrDO
        NewRow("CODART") = Conv(DRV("CODART"), VariantType.String)
        NewRow("DESCRART") = Conv(DRV("DESCRART"), VariantType.String)
        NewRow("VAR") = Conv(DRV("VAR"), VariantType.String)
        NewRow("QTA_RIC") = Conv(Qta, VariantType.Single)
        NewRow("QTA_RIC_TC") = Conv(QtaTC, VariantType.String)
        NewRow("COSTO") = Conv(DRV("COSTO"), VariantType.Double)

        ' With printing ticked, the label count equals the received quantity; otherwise it is 0
        ' and the row is left out of label printing.
        If CheckBoxStaEtich.IsChecked = True Then
            NewRow("QTA_STETIC") = Conv(Qta, VariantType.Single)
            NewRow("QTA_STETIC_TC") = Conv(QtaTC, VariantType.String)
        Else
            NewRow("QTA_STETIC") = Conv(0, VariantType.Single)
            NewRow("QTA_STETIC_TC") = Conv("", VariantType.String)

        End If

        UC_ListWiew_Ricevuti.table.Rows.Add(NewRow)

    End Sub

    ''' <summary>
    ''' Loads the article's size and colour codes when a code is given, and expands each into a list
    ''' with GEA.GetLista_TaglieColori. A missing code or an empty list falls back to a single
    ''' "T.UN." or "C.UN." entry.
    ''' </summary>
    Public Sub GetEleTC(CodArt As String)

        Dim TagArt As String = ""
        Dim ColArt As String = ""

        If CodArt <> "" Then
            Dim Magaz = New MagaRead(CodArt)
            TagArt = Magaz.TC_Taglie
            ColArt = Magaz.TC_Colori
        End If


        If TagArt <> "" Then
            EleTag = GEA.GetLista_TaglieColori(TagArt, "T")
        Else
            ReDim EleTag(1)
            EleTag(1) = "T.UN."
        End If

        If ColArt <> "" Then
            EleCol = GEA.GetLista_TaglieColori(ColArt, "C")
        Else
            ReDim EleCol(1)
            EleCol(1) = "C.UN."
        End If

        DescrizGriglia = "Cod." & CodArt

    End Sub

    ''' <summary>
    ''' Empties only the lower list after a Yes; the upper search results are left as they are.
    ''' </summary>
    Public Sub Pulisci()

        Dim mess As String

        mess = Traduci("Sarà svuotata la lista degli articoli selezionati" & vbCrLf & _
                        Traduci("Se non confermato in precedenza il lavoro sarà perduto") & vbCrLf & _
                        Traduci("Si vuole procedere ?"))

        If GlobalF35.Wpf_MessageBox(mess, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False) = Forms.DialogResult.Yes Then
            UC_ListWiew_Ricevuti.table.Rows.Clear()
        End If


    End Sub


    ''' <summary>
    ''' The wait cursor and status label wrap the search. CaricaDataGridDaRicevere catches its own
    ''' errors, so the cursor reset is reached.
    ''' </summary>
    Public Sub Ricerca()

        Me.Cursor = Input.Cursors.Wait

        [Global].LabelEstr_SetText(UC_MenuBar.LabelEstr, "Elaborazione in corso")
        CaricaDataGridDaRicevere()
        [Global].LabelEstr_SetText(UC_MenuBar.LabelEstr, "")

        Me.Cursor = Nothing


    End Sub


    ''' <summary>
    ''' Runs three phases, each in its own Try: label printing, stock movement, order update. A
    ''' failure in one phase is reported or ignored and the next phase still runs. The final
    ''' message, the clearing of the lower list and the new search happen in every case. It needs a
    ''' supplier code (a name alone is not enough) and at least one received row.
    ''' </summary>
    Public Sub CaricoMagazzino()

        Dim CliFor As String
        Dim Messaggio As String
        Dim NumeroEsterno As GEA_Numero_Esterno
        Dim sNumDoc As String
        Dim Serie As String
        Dim Col As Collection
        Dim DRV As DataRow
        Dim c As LormeTo.Maga
        Dim Art As String
        Dim NumEti As Integer
        Dim err As Errore


        CliFor = [Global].Conv(LinkTableCliFor.TxtCod.Text, VariantType.String)

        If [Global].Conv(CliFor, VariantType.String) = "" Then
            [Global].Messaggio("Inserire il fornitore")
            Exit Sub
        End If

        If UC_ListWiew_Ricevuti.table.Rows.Count = 0 Then
            [Global].Messaggio("Nessuna Riga Selezionata")
            Exit Sub
        End If

        Messaggio = Traduci("Sarà caricato il magazzino evadendo l'ordine") & vbCrLf & _
                        Traduci("Si vuole procedere ?")
        If GlobalF35.Wpf_MessageBox(Messaggio, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False) <> Forms.DialogResult.Yes Then
            Exit Sub
        End If

        ' The external document number is dated today, uses the current year and an empty series,
        ' and takes the number the user types. Input longer than 8 characters keeps its last 8, so
        ' "1234567890" becomes 34567890. A number that converts to 0 stops before anything is
        ' written.
        NumeroEsterno.Data = Now.Date
        NumeroEsterno.Anno = Year(Now)

        NumeroEsterno.Serie = ""

        sNumDoc = [Global].Conv(GlobalF35.Wpf_InputBox("Inserire il numero documento"), VariantType.String)
        If Len(sNumDoc) > 8 Then
            sNumDoc = Right(sNumDoc, 8)
        End If
        NumeroEsterno.Numero = Conv(sNumDoc, VariantType.Long)

        NumeroEsterno.Ext = ""

        If NumeroEsterno.Numero = 0 Then
            [Global].Messaggio("MOVIMENTO NON CREATO. Il numero deve essere indicato", "", True, True, False)
            Exit Sub
        End If

        Me.Cursor = Input.Cursors.Wait

        '--------------------------------------------------------------------------
        '------------------     BARCODE
        '--------------------------------------------------------------------------
        Try

            ' Each row with an article and a positive label count adds an entry
            ' "article;-1;count;". All entries then go to StampaEtichette in one call, and errors
            ' here are ignored.
            Col = New Collection

            For Each DRV In UC_ListWiew_Ricevuti.table.Rows

                DoEvents()

                Art = [Global].Conv(DRV("CODART"), VariantType.String)
                NumEti = [Global].Conv(DRV("QTA_STETIC"), VariantType.Integer)
                If Art <> "" And NumEti > 0 Then
                    Col.Add([Global].Conv(Art, VariantType.String) & ";" & "-1" & ";" & [Global].Conv(NumEti, VariantType.String) & ";")
                End If
            Next

            c = New LormeTo.Maga

            c.StampaEtichette("", Col, False)

        Catch ex As System.Exception
        End Try

        '--------------------------------------------------------------------------
        '------------------     MOVIMENTO DI MAGAZZINO
        '--------------------------------------------------------------------------

        Try
            Dim Prog As Long
            Dim NewMov As LormeTo.MovimentoMagazzino
            Dim NewMM_Riga As LormeTo.MovimentiMagazzino_Riga
            Dim Var As String
            Dim Qta As GEA_Quantita
            Dim Costo As Double
            Dim NewMagaRead As MagaRead

            ' The movement number comes from the progressive table under the key "MM".
            Prog = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "MM", True)

            NewMov = New LormeTo.MovimentoMagazzino(Prog)

            NewMov.DataMov = Now.Date
            NewMov.NumDoc = NumeroEsterno
            ' The movement is a purchase: it runs from the supplier as source into the configured
            ' warehouse GBL_MAGAZ.
            NewMov.Causale = GBL_CAUSALI_ACQUISTO
            NewMov.MagazProv = CliFor
            NewMov.MagazDest = GBL_MAGAZ

            Call ClearCollection(NewMov.MovimentiMagazzino_Righe)

            NewMM_Riga = Nothing

            For Each DRV In UC_ListWiew_Ricevuti.table.Rows

                Art = [Global].Conv(DRV("CODART"), VariantType.String)
                Var = ""

                ' The variant is passed to the movement only when variants are enabled; otherwise
                ' it is empty.
                If GBL_VARIANTI = True Then
                    Var = [Global].Conv(DRV("VAR"), VariantType.String)
                End If

                Qta = New GEA_Quantita
                Qta.Qta = [Global].Conv(DRV("QTA_RIC"), VariantType.Single)
                Qta.Qta_TC = [Global].Conv(DRV("QTA_RIC_TC"), VariantType.String)

                Costo = [Global].Conv(DRV("COSTO"), VariantType.Double)

                NewMM_Riga.Art = Art
                NewMM_Riga.Var = Var
                NewMM_Riga.Magaz = GBL_MAGAZ
                NewMM_Riga.MagazCon = CliFor
                NewMM_Riga.QtaCar = Qta
                ' The unload quantity is set to 0 using the same quantity structure as the load,
                ' through GEAQTA_SetQta.
                NewMM_Riga.QtaScar = Gea.GEAQTA_SetQta(NewMM_Riga.QtaCar, 0)
                NewMM_Riga.CostoUnitario = Costo

                If [Global].Conv(NewMM_Riga.Art, VariantType.String) <> "" Then

                    ' The article is re-read with its MA_NOMOVMAG flag. Rows whose article is
                    ' missing or flagged are left out of the movement, but they are still counted
                    ' in the order update below.
                    NewMagaRead = New MagaRead([Global].Conv(NewMM_Riga.Art, VariantType.String), "MA_NOMOVMAG")

                    If NewMagaRead.Exist = False Or NewMagaRead.NoMovMag Then

                    Else
                        NewMov.MovimentiMagazzino_Righe.Add(NewMM_Riga)


                    End If

                End If


            Next

            ' The whole movement, with all its accepted lines, is saved in one call.
            NewMov.Salva()

        Catch ex As System.Exception

            err = New Errore

            err.UnExpectedError(ErrInt.Generic, "Creazione movimento di magazzino fallito", Nothing, True, True)

        End Try

        '--------------------------------------------------------------------------
        '------------------     SCARICO ORDINI
        '--------------------------------------------------------------------------

        Try

            Dim NewOR As OrdineClienti = Nothing
            Dim lastNumero As Long = 0
            Dim NumOrd As Long
            Dim P As Long
            Dim Var As String
            Dim Qta As GEA_Quantita
            Dim ListaRigheOrdini As Collection
            Dim i As Integer
            Dim OR_Riga As OrdiniCliente_Riga

            ' Rows with order number 0 (added without an order) are skipped. Consecutive rows for
            ' the same order share one loaded order. When the number changes, the previous order
            ' is saved and the next one loaded, and the last order is saved after the loop.
            For Each DRV In UC_ListWiew_Ricevuti.table.Rows

                NumOrd = [Global].Conv(DRV("PK_NUMERO"), VariantType.Long)
                P = [Global].Conv(DRV("PK_PROGR"), VariantType.Long)

                If NumOrd > 0 Then

                    Art = [Global].Conv(DRV("CODART"), VariantType.String)
                    ' Unlike the movement phase, the variant here is read whatever the variants
                    ' setting is.
                    Var = [Global].Conv(DRV("VAR"), VariantType.String)

                    Qta = New GEA_Quantita
                    Qta.Qta = [Global].Conv(DRV("QTA_RIC"), VariantType.Single)
                    Qta.Qta_TC = [Global].Conv(DRV("QTA_RIC_TC"), VariantType.String)

                    If lastNumero <> NumOrd Then
                        If lastNumero <> 0 Then
                            NewOR.Salva(True, Nothing, Nothing, 0, True)
                        End If
                        NewOR = New OrdineClienti(NumOrd, True)
                        lastNumero = NumOrd
                    End If

                    ListaRigheOrdini = New Collection

                    ' PK_PROGR is matched by position: P is the 1-based index of the line in the
                    ' order's line collection. For example, P = 3 updates the third line, and only
                    ' if its article and variant equal the row's; otherwise nothing is added.
                    i = 0
                    For Each OR_Riga In NewOR.OrdiniCliente_Righe
                        i = i + 1
                        If i = P Then
                            If [Global].Conv(OR_Riga.Prodotto.Art, VariantType.String) = [Global].Conv(Art, VariantType.String) Then
                                If [Global].Conv(OR_Riga.Prodotto.Var, VariantType.String) = [Global].Conv(Var, VariantType.String) Then
                                    OR_Riga.QtaCons = GEAQTA_Somma(OR_Riga.QtaCons, Qta)
                                End If
                            End If
                        End If
                        ' Every line is copied into the new collection in its original order, so
                        ' reassigning it keeps the whole order intact.
                        ListaRigheOrdini.Add(OR_Riga)
                    Next

                    NewOR.OrdiniCliente_Righe = ListaRigheOrdini

                End If

            Next

            If lastNumero <> 0 Then
                NewOR.Salva(True, Nothing, Nothing, 0, True)
            End If

        Catch ex As System.Exception

            err = New Errore

            err.UnExpectedError(ErrInt.Generic, "Scarico Ordini fallito", Nothing, True, True)

        End Try

        ' The cursor reset and the success message also follow a phase that reported an error.
        Me.Cursor = Nothing

        [Global].Messaggio("Operazione eseguita correttamente")

        ' The search re-runs so fully delivered lines drop out of the upper list and partly
        ' delivered ones show their new remaining quantity.
        UC_ListWiew_Ricevuti.table.Rows.Clear()

        Ricerca()

    End Sub

    ''' <summary>
    ''' On Enter it searches with the typed article code. No match offers a row without an order,
    ''' exactly one match is picked as if clicked, and several matches are left for the user to
    ''' choose. The code is then cleared, so the next search is not filtered by article.
    ''' </summary>
    Public Sub PressKeyOnCodArt(e As Input.KeyEventArgs)

        If e.Key = Input.Key.Enter Then

            Ricerca()

            '-------------------------------------------------
            'Se non c'è in ordine diventa pulsante inserisci
            If UC_ListWiew.table.Rows.Count = 0 Then
                InserisceRigaSenzaOrdine()
            End If
            '-------------------------------------------------

            If UC_ListWiew.table.Rows.Count = 1 Then
                Dim DRV As DataRowView = DirectCast(UC_ListWiew.ListView1.Items(0), DataRowView)
                LV_Selection_Click(DRV)
            End If

            LinkTableArticolo.TxtCod.Text = ""


        End If


    End Sub

    ''' <summary>
    ''' Adds a received row for an article with no open order line. It requires a supplier code and
    ''' an existing article. The cost comes from the supplier's purchase price list with an empty
    ''' variant. Order number and position are 0, so the order update skips the row while the stock
    ''' movement includes it.
    ''' </summary>
    Public Sub InserisceRigaSenzaOrdine()

        Dim CliFor As String
        Dim NumOrd As Long = 0
        Dim InnOrd As Integer = 0
        Dim CodArt As String
        Dim Var As String = ""
        Dim QtaTC As String
        Dim NewRow As DataRow
        Dim Qta As Single
        Dim DRV As DataRowView
        Dim QtaTot As Single
        Dim InOrdine As Boolean = True


        CliFor = [Global].Conv(LinkTableCliFor.TxtCod.Text, VariantType.String)

        If [Global].Conv(CliFor, VariantType.String) = "" Then
            [Global].Messaggio("Inserire il fornitore")
            Exit Sub
        End If


        CodArt = Conv(LinkTableArticolo.TxtCod.Text, VariantType.String)

        Dim Articolo As New LormeTo.MagaRead(CodArt)

        If Articolo.Exist = False Then

            GlobalF35.Wpf_MessageBox("Articolo non presente", "", Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)

        Else

            Dim ADescr As String = Conv(Articolo.Descri, VariantType.String)
            Dim ValVar As String = ""

            '----------------------------------------------------
            'PREZZO
            '----------------------------------------------------
            Dim Costo As Double
            Dim newListino As New Listino(New Listino_Chiave With {.Tipo = GEA_TipoListino.Acquisti, _
                                       .CliFor = Conv(LinkTableCliFor.TxtCod.Text, VariantType.String), _
                                       .CodArt = Conv(CodArt, VariantType.String), _
                                       .Var = Conv(ValVar, VariantType.String), _
                                       .Valuta = GBL_EURO})

            Costo = Gea.CalcolaImporto(newListino.Pre)
            '----------------------------------------------------

            Qta = 0.0
            QtaTC = "0"

            ' In size/colour mode the grid opens starting from 0 and returns its totals through
            ' GBL_WQTA and GBL_WQTA_TC; otherwise a plain input box asks for the quantity.
            If GBL_TAGLIECOLORI = True Then
                Call GetEleTC(CodArt)

                Dim GV1 As New GrigliaTC1
                Call GV1.SetTaglieColori(Qta, QtaTC, EleTag, EleCol, "Quantità ricevuta di " & CodArt)
                GV1.ShowDialog()

                Qta = CSng(GBL_WQTA)
                QtaTC = GBL_WQTA_TC
            Else
                Qta = [Global].Conv(GlobalF35.Wpf_InputBox("Quantità Ricevuta (l'articolo non è in ordine)", , Qta), VariantType.Single)

                If Qta = 0.0 Then Exit Sub
            End If

            ' The second check catches a zero returned by the grid, which the input-box branch
            ' already tests.
            If Qta = 0.0 Then Exit Sub

            NewRow = UC_ListWiew_Ricevuti.table.NewRow

            NewRow("PK_NUMERO") = NumOrd
            NewRow("PK_PROGR") = InnOrd
            NewRow("CODART") = Conv(CodArt, VariantType.String)
            NewRow("DESCRART") = Conv(ADescr, VariantType.String)
            NewRow("VAR") = Conv(ValVar, VariantType.String)
            NewRow("QTA_RIC") = Conv(Qta, VariantType.Single)
            NewRow("QTA_RIC_TC") = Conv(QtaTC, VariantType.String)
            NewRow("COSTO") = Conv(Costo, VariantType.Double)

            ' Label counts follow the checkbox just as in LV_Selection_Click.
            If CheckBoxStaEtich.IsChecked = True Then
                NewRow("QTA_STETIC") = Conv(Qta, VariantType.Single)
                NewRow("QTA_STETIC_TC") = Conv(QtaTC, VariantType.String)
            Else
                NewRow("QTA_STETIC") = Conv(0, VariantType.Single)
                NewRow("QTA_STETIC_TC") = Conv("", VariantType.String)

            End If

            UC_ListWiew_Ricevuti.table.Rows.Add(NewRow)

        End If

    End Sub


End Class
