' Lets the user count stock for one warehouse and turn the counts into an inventory-difference
' movement. Ricerca fills UC_ListWiew with each article and variant's stock, optionally filtered
' by article and location. A click on a row, or Enter on an article code that leaves one row, asks
' for the counted quantity and appends the count and its difference from stock to
' UC_ListWiew_Inventario. FGo then posts that list as one warehouse movement, clears it and
' searches again. EleTag and EleCol are shared between GetEleTC and the size/colour grid, so
' GetEleTC has to run before the grid opens.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports GarroNor

Public Class InventoryWindow
    Inherits Window

    ''' <summary>
    ''' Size list passed to the size/colour grid, rebuilt by GetEleTC for each clicked article; when
    ''' the article has no size list it is a two-slot array with only index 1 set.
    ''' </summary>
    Private EleTag() As String
    ''' <summary>
    ''' Colour list, built and used the same way as EleTag.
    ''' </summary>
    Private EleCol() As String
    Private DescrizGriglia As String

#Region "Form"

    ''' <summary>
    ''' Hooks up the events, links and grids before the first Ricerca, so the search already sees
    ''' the default warehouse and the counted list has its columns before any row can be added.
    ''' </summary>
    Private Sub PDA41_WPF_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        GlobalF35.SetWindow(Me, "Giacenze e Inventario", True, True) 'Set the Window
        GeaForm.VerificaCodiceIdentificazione(False) 'it is call..need it for link F1 & F6 with Windows instance
        [Global].VENDOR_SITE_HELP_PAGETOVIEW = "PDA41"

        'UC_MenuBar
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "Crea Differenza Inventariale")
        ' The menu bar's Go action posts the counted list, and its Exit action asks for
        ' confirmation while counts are pending.
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        AddHandler UC_MenuBar.FExit, AddressOf FExit

        'Eventi UC_ListWiew:
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click 'Selezione singola(al click)

        ' Enter in the article code runs a filtered search and may open the count prompt directly
        ' (see PressKeyOnCodArt).
        AddHandler LinkTableArticolo.PressKeyOnCod, AddressOf PressKeyOnCodArt

        'Set Magazzino
        ALRINO.SetLinkTables(LinkTableMagaz, GEA_SetLinkTable.Anag, "Magazzino", "", False, True, True)
        ' Prefilled with Gea.GBL_MAGAZ, so the first Ricerca is not stopped by the empty-warehouse
        ' check.
        LinkTableMagaz.TxtCod.Text = Gea.GBL_MAGAZ

        'Set Articolo
        ALRINO.SetLinkTables(LinkTableArticolo, GEA_SetLinkTable.Magaz, "", "", False, True, True)

        CreaBarraMenu()

        CreaGridSelezionati()

        Ricerca()

    End Sub


    ''' <summary>
    ''' Defines the counted-list columns. Their names must match those written in LV_Selection_Click
    ''' and read in CaricoMagazzino. The TC columns have width 0, so they hold the size/colour
    ''' strings without showing them.
    ''' </summary>
    Public Sub CreaGridSelezionati()
        UC_ListWiew_Inventario.SetControl(Nothing, False, True, "AllowInsDel", "CTRL", Nothing, 24)
        UC_ListWiew_Inventario.AllowSort = False 'PER NON ORDINARE IL DATAGRID (modifica 09/02/2011)
        UC_ListWiew_Inventario.AddColumn("CODART", 100, "Cod.", GetType(String), True, "", Nothing, Nothing, "", True)
        UC_ListWiew_Inventario.AddColumn("DESCRART", 130, "Articolo", GetType(String), True, "", Nothing, Nothing, "", True)
        Dim LarVAR As Integer = 0
        If Gea.GBL_VARIANTI Then
            LarVAR = 40
        End If
        ' The variant column gets width 0, and so stays hidden, unless Gea.GBL_VARIANTI is set.
        UC_ListWiew_Inventario.AddColumn("VAR", LarVAR, "Variante", GetType(String), True, "", Nothing, Nothing, "", True)
        UC_ListWiew_Inventario.AddColumn("UM", 40, "U.M.", GetType(String), True, "", Nothing, Nothing, "", True)
        UC_ListWiew_Inventario.AddColumn("QTA_INV", 60, "Trovati", GetType(Single), True, "", Nothing, Nothing, "", True)
        UC_ListWiew_Inventario.AddColumn("QTA_INV_TC", 0, "Trovati TC", GetType(String), True, "", Nothing, Nothing, "", True)
        UC_ListWiew_Inventario.AddColumn("QTA_DIFFINV", 60, "Differenza Inventariale", GetType(Single), True, "", Nothing, Nothing, "", True)
        UC_ListWiew_Inventario.AddColumn("QTA_DIFFINV_TC", 0, "Differenza Inventariale TC", GetType(String), True, "", Nothing, Nothing, "", True)

        ' The counted list starts empty. FExit and CaricoMagazzino both test its row count.
        UC_ListWiew_Inventario.table.Rows.Clear()
    End Sub

    ''' <summary>
    ''' Adds the Ricerca and Pulisci menu items, which run the search and clear the counted list.
    ''' </summary>
    Public Sub CreaBarraMenu()

        Dim AllowDelete As Boolean = True
        Dim VoceMenuRicerca As MenuItem
        VoceMenuRicerca = GlobalF35.Wpf_SetMenuItem("Ricerca", Sub() Ricerca(), "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        UC_MenuBar.AddMenu(VoceMenuRicerca)

        Dim VoceMenuPuliscianodati As MenuItem
        VoceMenuPuliscianodati = GlobalF35.Wpf_SetMenuItem("Pulisci", Sub() Pulisci(), "", "", Nothing, Nothing, "", ModifierKeys.None, Key.None)
        UC_MenuBar.AddMenu(VoceMenuPuliscianodati)

    End Sub

    Public Sub FExit()
        ' With no counted rows, exit goes ahead without asking. Otherwise Yes lets it continue,
        ' and No, the default button, sets AbortExit to keep the window open.
        If UC_ListWiew_Inventario.table.Rows.Count = 0 Then Exit Sub
        If GlobalF35.Wpf_MessageBox("Si vuole uscire senza salvare ?", Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = System.Windows.Forms.DialogResult.Yes Then
        Else
            UC_MenuBar.AbortExit = True
        End If
    End Sub

#End Region

#Region "Ricerca"

    ''' <summary>
    ''' Both parameters are ignored; the only action is CaricoMagazzino.
    ''' </summary>
    Public Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
        CaricoMagazzino()
    End Sub


    ''' <summary>
    ''' Builds one grouped query over MM_MOV joined to MA_ANAG, giving one row per warehouse,
    ''' article, description, unit, location and variant. The warehouse is required, and the article
    ''' and location filters are added only when filled in. The result is bound to UC_ListWiew and
    ''' its columns are added on every call.
    ''' </summary>
    Public Sub CaricaDataGridDaRicevere()

        Dim MagaMagaz As String = [Global].Conv(LinkTableMagaz.TxtCod.Text, VariantType.String, "")

        ' With no warehouse, a message is shown and the stock list is left as it was.
        If [Global].Conv(MagaMagaz, VariantType.String, "") = "" Then
            [Global].Messaggio("Inserire il Magazzino", "", True, False, False)
            Exit Sub
        End If

        Try

            Dim xr As Integer = 0
            Dim SqlSelect As String = ""

            'SQL SELECT ----------------------------------------------------------------
            SqlSelect = SqlSelect & "SELECT "
            SqlSelect = SqlSelect & "MM_MOV.MM_MAGAZ, "
            SqlSelect = SqlSelect & "MM_MOV.MM_CODART, "
            SqlSelect = SqlSelect & "MA_ANAG.MA_DESCRI, "
            SqlSelect = SqlSelect & "MA_ANAG.MA_UNMIS1, "
            SqlSelect = SqlSelect & "MA_ANAG.MA_UBICAZIONE, "
            SqlSelect = SqlSelect & "MM_MOV.MM_VAR, "

            Dim CamptoSum As String = "Sum(MM_MOV.MM_QTACAR)"
            Dim CamptoSum2 As String = "Sum(MM_MOV.MM_QTASCAR)"

            SqlSelect = SqlSelect & CamptoSum & " AS QC, "
            SqlSelect = SqlSelect & CamptoSum2 & " AS QS, "
            ' GIAC is loads minus unloads, e.g. loads of 10 and 5 against an unload of 3 give 12.
            ' It repeats both aggregates because the QC and QS aliases cannot be referenced within
            ' the same SELECT list.
            SqlSelect = SqlSelect & "(" & CamptoSum & " - " & CamptoSum2 & ") AS GIAC "

            SqlSelect = SqlSelect & " FROM (MM_MOV INNER JOIN MA_ANAG ON MM_MOV.MM_CODART = MA_ANAG.MA_COD) "

            Dim xValore As String = LinkTableMagaz.TxtCod.Text
            SqlSelect = SqlSelect & " WHERE MM_MOV.MM_MAGAZ = " & DBFunct.CSQL(xValore, ConvSQL.Stringa, False)

            xValore = LinkTableArticolo.TxtCod.Text
            If xValore <> "" Then
                SqlSelect = SqlSelect & " AND MM_MOV.MM_CODART = " & DBFunct.CSQL(xValore, ConvSQL.Stringa, False)
            End If

            xValore = [Global].Conv(txtUbicazione.Text, VariantType.String, "")
            If xValore <> "" Then
                SqlSelect = SqlSelect & " AND MA_ANAG.MA_UBICAZIONE = " & DBFunct.CSQL(xValore, ConvSQL.Stringa, False)
            End If

            ' Every non-aggregated SELECT column has to appear here, so a new column in the SELECT
            ' needs a matching entry in this list.
            SqlSelect = SqlSelect & " GROUP BY "
            SqlSelect = SqlSelect & "MM_MOV.MM_MAGAZ, "
            SqlSelect = SqlSelect & "MM_MOV.MM_CODART, "
            SqlSelect = SqlSelect & "MA_ANAG.MA_DESCRI, "
            SqlSelect = SqlSelect & "MA_ANAG.MA_UNMIS1, "
            SqlSelect = SqlSelect & "MA_ANAG.MA_UBICAZIONE, "
            SqlSelect = SqlSelect & "MM_MOV.MM_VAR "

            ' Rows come out grouped by location, then by article and variant.
            SqlSelect = SqlSelect & " ORDER BY MA_ANAG.MA_UBICAZIONE, MM_MOV.MM_CODART, MM_MOV.MM_VAR "

            Dim objDBMaster As New DBMaster(Nothing, Nothing, "", False, Nothing, True)
            objDBMaster.Open("", Nothing, SqlSelect, False, Nothing)
            UC_ListWiew.SetControl(objDBMaster.DS, False, False, "", "", Nothing, 24)
            objDBMaster.Close()
            objDBMaster = Nothing

            UC_ListWiew.AddColumn("MM_CODART", 70, "Cod.", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("MA_DESCRI", 180, "Articolo", GetType(String), True, "", Nothing, Nothing, "", True)
            Dim LarVAR As Integer = 0
            If Gea.GBL_VARIANTI Then
                LarVAR = 40
            End If
            UC_ListWiew.AddColumn("MM_VAR", LarVAR, "Variante", GetType(String), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("MA_UNMIS1", 40, "U.M.", GetType(String), True, "", Nothing, Nothing, "", True)
            ' This Giacenza is only displayed. The difference in LV_Selection_Click is computed
            ' against the quantity from GetGiacenza_GEAQTA, not against this column.
            UC_ListWiew.AddColumn("GIAC", 60, "Giacenza", GetType(Single), True, "", Nothing, Nothing, "", True)
            UC_ListWiew.AddColumn("MA_UBICAZIONE", 150, "Ubicazione", GetType(String), True, "", Nothing, Nothing, "", True)

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Reads the article and variant from the clicked row and fetches their stock for the chosen
    ''' warehouse from Maga. It then asks for the counted quantity, either as a plain number or on
    ''' the size/colour grid, and appends a row with the count and the difference.
    ''' </summary>
    Public Sub LV_Selection_Click(DRV As DataRowView)

        Dim MagaMagaz As String = [Global].Conv(LinkTableMagaz.TxtCod.Text, VariantType.String, "")

        If [Global].Conv(MagaMagaz, VariantType.String, "") = "" Then
            [Global].Messaggio("Inserire il Magazzino", "", True, False, False)
            Exit Sub
        End If

        Dim CodArt As String
        CodArt = [Global].Conv(DRV("MM_CODART"), VariantType.String, "")
        Dim CodVarArt As String = [Global].Conv(DRV("MM_VAR"), VariantType.String, "")

        Dim objMaga As New Maga(CodArt, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)

        Dim wGiacenza(2) As GEA_Quantita
        ' The period starts the day after Gea.GBL_DATACH_MAGAZ. The returned array replaces the
        ' one declared above, and only element 0 is read afterwards.
        wGiacenza = objMaga.GetGiacenza_GEAQTA(Gea.GBL_DATACH_MAGAZ.Date.AddDays(1), #12/31/2100#, CodVarArt, MagaMagaz)
        Dim GiacQtaCar As Single = [Global].Conv(wGiacenza(0).Qta, VariantType.Single, "")
        Dim GiacQtaCar_TC As String = [Global].Conv(wGiacenza(0).Qta_TC, VariantType.String, "")

        Dim wQtaInv As Single
        Dim wQtaInv_TC As String

        ' GetEleTC runs first so that EleTag and EleCol belong to this article. The grid opens
        ' prefilled with the stock, and the result is read from [Global].GBL_WQTA and GBL_WQTA_TC
        ' once ShowDialog returns.
        If Gea.GBL_TAGLIECOLORI Then ' Se gestione taglie colori in uscita

            'Ricerca elementi della tabella TAGLIECOLORI
            GetEleTC(CodArt)

            'Griglia TC standard
            Dim grigliaTC As New GrigliaTC1
            grigliaTC.SetTaglieColori(GiacQtaCar, GiacQtaCar_TC, EleTag, EleCol, "Quantità trovata di " + [Global].Conv(objMaga.Descri, VariantType.String, "") + " (" + CodArt + ")", False)
            grigliaTC.ShowDialog()
            wQtaInv = [Global].GBL_WQTA
            wQtaInv_TC = [Global].GBL_WQTA_TC

        Else ' Se NON gestione taglie colori in uscita

            ' The prompt is prefilled with the current stock, and an empty answer adds no row.
            Dim InputValue As String = GlobalF35.Wpf_InputBox("Quantità Trovata", "", GiacQtaCar, False)

            If InputValue = "" Then Exit Sub

            wQtaInv = [Global].Conv(InputValue, VariantType.Single, "")
            ' Without size/colour handling, the TC value is simply the plain quantity as a string,
            ' so the TC subtraction below still has an operand.
            wQtaInv_TC = wQtaInv
        End If

        ' The difference is counted minus stock, e.g. a stock of 12 and a count of 9 give -3,
        ' which CaricoMagazzino posts as an unload of 3.
        Dim wQtaDiff As Single = [Global].Conv(wQtaInv, VariantType.Single, "") - [Global].Conv(wGiacenza(0).Qta, VariantType.Single, "")
        ' The same difference is taken cell by cell on the TC strings, counted minus stock,
        ' through Gea.GEAQTA_Sottrae.
        Dim wQtaDiff_TC As String = Gea.GEAQTA_Sottrae([Global].Conv(wQtaInv_TC, VariantType.String, ""), [Global].Conv(wGiacenza(0).Qta_TC, VariantType.String, ""))

        ' A count that matches the stock adds nothing, so only real differences are posted. With
        ' the same total, a count split otherwise by size/colour still leaves a positive cell.
        If wQtaDiff = 0 And Gea.GEAQTA_GetQtaFromTC(Gea.GEAQTA_Operazione("SOLOPOSITIVI", wQtaDiff_TC, "")) = 0 Then Exit Sub

        ' Rows are appended and never merged, so counting the same article twice gives two rows,
        ' and both reach the loop in CaricoMagazzino.
        Dim nuovariga As DataRow
        nuovariga = UC_ListWiew_Inventario.table.NewRow
        nuovariga("CODART") = [Global].Conv(DRV("MM_CODART"), VariantType.String, "")
        nuovariga("DESCRART") = [Global].Conv(DRV("MA_DESCRI"), VariantType.String, "")
        nuovariga("VAR") = [Global].Conv(DRV("MM_VAR"), VariantType.String, "")
        nuovariga("UM") = [Global].Conv(DRV("MA_UNMIS1"), VariantType.String, "")
        nuovariga("QTA_INV") = [Global].Conv(wQtaInv, VariantType.Single, "")
        nuovariga("QTA_INV_TC") = [Global].Conv(wQtaInv_TC, VariantType.String, "")
        nuovariga("QTA_DIFFINV") = [Global].Conv(wQtaDiff, VariantType.Single, "")
        nuovariga("QTA_DIFFINV_TC") = [Global].Conv(wQtaDiff_TC, VariantType.String, "")
        UC_ListWiew_Inventario.table.Rows.Add(nuovariga)

    End Sub

    ''' <summary>
    ''' Reads the article's size and colour codes through MagaRead and expands them with
    ''' Gea.GetLista_TaglieColori, using "T" for sizes and "C" for colours. An empty article code or
    ''' an empty field falls back to a single placeholder size or colour.
    ''' </summary>
    Public Sub GetEleTC(ByVal CodArt As String)

        Dim TC_Taglie As String = ""
        Dim TC_Colori As String = ""

        If CodArt <> "" Then
            Dim objArt As New MagaRead(CodArt, "*", GlobalLanguage.Italiano)
            TC_Taglie = objArt.TC_Taglie
            TC_Colori = objArt.TC_Colori
        End If

        If TC_Taglie <> "" Then
            EleTag = Gea.GetLista_TaglieColori(TC_Taglie, "T")
        Else
            ReDim EleTag(1)
            EleTag(1) = "T.UN."
        End If

        If TC_Colori <> "" Then
            EleCol = Gea.GetLista_TaglieColori(TC_Colori, "C")
        Else
            ReDim EleCol(1)
            EleCol(1) = "C.UN."
        End If

        DescrizGriglia = "Cod." & CodArt

    End Sub


    ''' <summary>
    ''' Clears only the counted list, after a Yes/No prompt whose default is No. The stock list
    ''' stays as it is.
    ''' </summary>
    Public Sub Pulisci()
        Dim xMsg As String = [Global].Traduci("Sarà svuotata la lista degli articoli selezionati" & vbCrLf & _
                         [Global].Traduci("Se non confermato in precedenza il lavoro sarà perduto", 98, True, True, False) & vbCrLf & _
                         [Global].Traduci("Si vuole procedere ?", 98, True, True, False), 98, True, True, False)

        If GlobalF35.Wpf_MessageBox(xMsg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = System.Windows.Forms.DialogResult.Yes Then
            UC_ListWiew_Inventario.table.Rows.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Shows the wait cursor and a progress label while the stock list is rebuilt, and resets both
    ''' afterwards.
    ''' </summary>
    Public Sub Ricerca()

        Me.Cursor = Cursors.Wait
        [Global].LabelEstr_SetText(UC_MenuBar.LabelEstr, "Elaborazione in corso", True)
        CaricaDataGridDaRicevere()
        [Global].LabelEstr_SetText(UC_MenuBar.LabelEstr, "", True)
        Me.Cursor = Nothing

    End Sub

#End Region

#Region "Creazione movimento DI"

    ''' <summary>
    ''' Needs a warehouse and at least one counted row, then asks for confirmation. It takes the
    ''' next movement number and builds a header dated today with the inventory-difference reason
    ''' code and the same warehouse as source and destination. It then adds a line for each counted
    ''' row and saves. After a successful save the list is cleared and Ricerca reloads the stock.
    ''' </summary>
    Public Sub CaricoMagazzino()

        'Read Magazzino
        Dim MagaMagaz As String = [Global].Conv(LinkTableMagaz.TxtCod.Text, VariantType.String, "")

        If [Global].Conv(MagaMagaz, VariantType.String, "") = "" Then
            [Global].Messaggio("Inserire il Magazzino", "", True, False, False)
            Exit Sub
        End If

        If UC_ListWiew_Inventario.table.Rows.Count = 0 Then
            [Global].Messaggio("Nessuna Riga Selezionata", "", True, False, False)
            Exit Sub
        End If

        Dim xMsg As String = [Global].Traduci("Sarà creato il movimento di differenza inventariale" & vbCrLf & _
                         [Global].Traduci("Si vuole procedere ?", 98, True, True, False), 98, True, True, False)

        If GlobalF35.Wpf_MessageBox(xMsg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = System.Windows.Forms.DialogResult.Yes Then

            Me.Cursor = Cursors.Wait

            Try

                Dim PrgMovMagaz As Long = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "MM", True, 0, 0)

                'Crea Movimento Magazzino testata
                Dim objTestMovMagaz As New MovimentoMagazzino(PrgMovMagaz, True, Nothing, Nothing, Nothing, Nothing)
                objTestMovMagaz.DataMov = Now.Date
                objTestMovMagaz.Causale = Gea.GBL_CAUSALI_DIFFERENZA_INVENTARIALE
                objTestMovMagaz.MagazProv = MagaMagaz
                objTestMovMagaz.MagazDest = MagaMagaz
                ' The header's line collection is emptied before the loop adds the counted rows.
                [Global].ClearCollection(objTestMovMagaz.MovimentiMagazzino_Righe)

                Dim objTestMovMagazRig As MovimentiMagazzino_Riga = Nothing
                For Each Row As DataRow In UC_ListWiew_Inventario.table.Rows

                    Dim wCodArt As String = [Global].Conv(Row("CODART"), VariantType.String, "")
                    Dim wVarArt As String = ""
                    ' The variant is taken from the row only when Gea.GBL_VARIANTI is set;
                    ' otherwise the line gets an empty variant.
                    If Gea.GBL_VARIANTI Then
                        wVarArt = [Global].Conv(Row("VAR"), VariantType.String, "")
                    End If

                    Dim wQtaCar As New GEA_Quantita
                    Dim wQtaScar As New GEA_Quantita

                    ' A positive difference becomes a load, and a negative one becomes an unload
                    ' with the sign flipped. The TC string is multiplied by -1 as well, e.g. -2
                    ' becomes an unload of 2.
                    If [Global].Conv(Row("QTA_DIFFINV"), VariantType.Single, "") > 0 Then
                        wQtaCar.Qta = [Global].Conv(Row("QTA_DIFFINV"), VariantType.Single, "")
                        wQtaCar.Qta_TC = [Global].Conv(Row("QTA_DIFFINV_TC"), VariantType.String, "")
                        wQtaScar.Qta = 0
                        wQtaScar.Qta_TC = ""
                    ElseIf [Global].Conv(Row("QTA_DIFFINV"), VariantType.Single, "") = 0 Then
                        ' Same total, other split by size/colour: the cells found over stock are
                        ' loaded and those found short are unloaded.
                        wQtaCar.Qta_TC = Gea.GEAQTA_Operazione("SOLOPOSITIVI", [Global].Conv(Row("QTA_DIFFINV_TC"), VariantType.String, ""), "")
                        wQtaCar.Qta = Gea.GEAQTA_GetQtaFromTC(wQtaCar.Qta_TC)
                        ' Example: a TC difference of +2 in one cell and -2 in another makes a
                        ' load of 2 from the first cell and, after the sign flip, an unload of 2
                        ' from the second.
                        wQtaScar.Qta_TC = Gea.GEAQTA_Operazione("SOLOPOSITIVI", Gea.GEAQTA_Moltiplica([Global].Conv(Row("QTA_DIFFINV_TC"), VariantType.String, ""), -1), "")
                        wQtaScar.Qta = Gea.GEAQTA_GetQtaFromTC(wQtaScar.Qta_TC)
                    Else
                        wQtaCar.Qta = 0
                        wQtaCar.Qta_TC = ""
                        wQtaScar.Qta = [Global].Conv(Row("QTA_DIFFINV"), VariantType.Single, "") * -1
                        wQtaScar.Qta_TC = Gea.GEAQTA_Moltiplica([Global].Conv(Row("QTA_DIFFINV_TC"), VariantType.String, ""), -1)
                    End If

                    objTestMovMagazRig.Art = wCodArt
                    objTestMovMagazRig.Var = wVarArt
                    objTestMovMagazRig.Magaz = MagaMagaz
                    objTestMovMagazRig.MagazCon = MagaMagaz 'Magazzino Controllato
                    objTestMovMagazRig.QtaCar = wQtaCar
                    objTestMovMagazRig.QtaScar = wQtaScar

                    ' Lines with an empty article code are not added. MagaRead, reading
                    ' MA_NOMOVMAG, also keeps out articles that do not exist or are flagged
                    ' NoMovMag, and no message is shown for them.
                    If [Global].Conv(objTestMovMagazRig.Art, VariantType.String, "") <> "" Then
                        'Controllo se articolo movimentabile
                        Dim objArtRead As New MagaRead([Global].Conv(objTestMovMagazRig.Art, VariantType.String, ""), "MA_NOMOVMAG", GlobalLanguage.Italiano)
                        If objArtRead.Exist = False Or objArtRead.NoMovMag = True Then
                            'ERRORE..NON MOVIMENTABILE
                        Else
                            objTestMovMagaz.MovimentiMagazzino_Righe.Add(objTestMovMagazRig, Nothing, Nothing, Nothing)
                        End If
                    End If

                Next
                'Salva
                If objTestMovMagaz.Salva(True, Nothing, Nothing, 0, True) > 0 Then
                    ' A result above zero from Salva counts as failure. The method leaves before
                    ' clearing the list, so the counts remain and can be posted again.
                    Me.Cursor = Nothing
                    [Global].Messaggio("Creazione movimento di magazzino fallito", "", True, False, False)
                    Exit Sub
                End If

            Catch ex As Exception

                ' Any exception while building or saving is reported through Errore, and the
                ' counted list is kept.
                Dim errore As New Errore
                errore.UnExpectedError(ErrInt.Generic, "Creazione movimento di magazzino fallito", Nothing, True, True)
                Me.Cursor = Nothing
                Exit Sub

            End Try

            Me.Cursor = Nothing
            [Global].Messaggio("Operazione eseguita correttamente", "", True, False, False)

            ' The counted list is cleared only after a successful save. Ricerca then refreshes the
            ' stock so the new movement is reflected.
            UC_ListWiew_Inventario.table.Rows.Clear()
            Ricerca()
        End If


    End Sub


#End Region

#Region "Link"

    ''' <summary>
    ''' On Enter, searches with the typed article code. If exactly one row comes back, it opens the
    ''' count prompt as though that row had been clicked. The code is then cleared so the next
    ''' search is not limited to that article.
    ''' </summary>
    Public Sub PressKeyOnCodArt(e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Return Then

            Ricerca()

            If UC_ListWiew.table.Rows.Count = 1 Then
                ' Items of ListView1 are cast to DataRowView, the same type that Selection_Click
                ' passes to LV_Selection_Click.
                Dim DRV As DataRowView = CType(UC_ListWiew.ListView1.Items(0), DataRowView)
                LV_Selection_Click(DRV)
            End If

            LinkTableArticolo.TxtCod.Text = ""
        End If
    End Sub


#End Region
End Class
