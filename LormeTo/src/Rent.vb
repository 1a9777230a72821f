' Represents one booking row of NO_PRENOTAZIONI and loads and saves its fields through the DBClass
' base, which binds each member to a column in TrattaListaChiavi and TrattaListaCampi. Changing
' the rented object reloads the optional list and recomputes the price. CalcolaPrezzo sums a daily
' rate, adjusted by date-range price rules and a per-day discount table, then adds each selected
' optional's cost times the number of days. The optional selection lives in the Optionals memo and
' in an optional WinForms or WPF list passed to the constructor: the memo is copied to the list on
' load, and the list is copied back to the memo before saving or pricing. Two grid routines draw
' an availability calendar of all rented objects, one column per day, colouring booked, confirmed
' and double-booked cells, and GeneraFattura turns the booking into a customer invoice and records
' its number.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports System.Windows.Forms
Imports ClsB_BaseUC
Imports <xmlns:ns="DBInterface.xsd">

''' <summary>
''' Classe relativa alla tabell NO_PRENOTAZIONI
''' </summary>
''' <remarks></remarks>
Public Class Rent
    Inherits DBClass

#Region " Dichiarazioni"
    ''' <summary>
    ''' Booking number bound to RN_NUMERO. 0 means not yet numbered, so the constructor skips the
    ''' read and the save path draws a new number.
    ''' </summary>
    Private W_Numero As Long
    ''' <summary>
    ''' Booking period. Both days are inclusive in pricing and in the calendar grids.
    ''' </summary>
    Public DataIn As Date
    Public DataOut As Date
    Public DataOrd As Date
    ''' <summary>
    ''' Customer code, joined to AN_ANAG.AN_COD. Cliente_Desc receives the joined company name.
    ''' </summary>
    Public Cliente As String
    Public Cliente_Desc As String
    ''' <summary>
    ''' _RentObj backs the RentObj property. OldRentObj holds the last value seen, so the setter
    ''' only reacts to a real change.
    ''' </summary>
    Private _RentObj As String
    Private OldRentObj As String
    Public RentObj_Desc As String
    ''' <summary>
    ''' Totale is overwritten by CalcolaPrezzo whenever automatic pricing is on or the calculation
    ''' is forced. Pagato is only stored.
    ''' </summary>
    Public Totale As Double
    Public Pagato As Double
    ''' <summary>
    ''' When False, CalcolaPrezzo leaves Totale untouched unless forced. Salva clears it once an
    ''' invoice exists.
    ''' </summary>
    Public CalcPrezzoAuto As Boolean
    Public Confermato As Boolean
    ''' <summary>
    ''' Number of the customer invoice generated from this booking. 0 means none, so GeneraFattura
    ''' creates one and stores its number here.
    ''' </summary>
    Public RifFatt As Long
    Public Note As String
    ''' <summary>
    ''' Optional codes, one per line, each followed by CRLF. The list views are checked against this
    ''' memo and rebuilt into it.
    ''' </summary>
    Public Optionals As String
    ''' <summary>
    ''' Readable trace of the last CalcolaPrezzo run: one line per day and per optional, each with
    ''' the running total.
    ''' </summary>
    Public UltimoCalcoloPrezzo As String

    ''' <summary>
    ''' Either list may be Nothing, and each routine that touches them checks first. The WPF one is
    ''' held as Object, so its members are resolved at run time.
    ''' </summary>
    Dim ListViewOptional As ListView
    Dim ListViewWpfOptional As Object
#End Region


    ''' <summary>
    ''' Order matters here. The transaction link and defaults come first, the row is read only for a
    ''' nonzero number, and the optional lists are filled after the read so their checks reflect the
    ''' loaded Optionals memo.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Sub New(Optional ByVal Numero As Long = 0, _
                   Optional ByVal ClsFather As DBClass = Nothing, _
                   Optional ByVal ListView_Optional As ListView = Nothing, _
                   Optional ListViewWpf_Optional As UCWPF_SuperListView = Nothing)

        ' The parent is passed to SetTransactionObject before any read, so the read below already
        ' runs with that setting.
        If ClsFather IsNot Nothing Then
            SetTransactionObject(ClsFather)
        End If
        Call SetPropertiesDefault()

        Table = "NO_PRENOTAZIONI"

        W_Numero = Numero
        ' For a Long, Nothing is 0, so the row is read only when a number was given.
        If W_Numero <> Nothing Then
            Call ReadTable()
        End If

        ListViewOptional = ListView_Optional
        ListViewWpfOptional = ListViewWpf_Optional
        Call CaricaListViewOptional()

        ' Aligns the change-detection value with the loaded object, so a later assignment of the
        ' same code neither reloads the list nor reprices.
        OldRentObj = RentObj

        DescrizioneOggettoDBClass = "Prenotazione N.Int." & W_Numero

    End Sub
    ''' <summary>
    ''' Binds W_Numero to the RN_NUMERO key column, which is why Elimina and the save path assign
    ''' W_Numero before their Stop step.
    ''' </summary>
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        TrattaCampi(TIPO, ListPrimaryKeys, "RN_NUMERO", W_Numero, 0, 10, "?")

    End Sub
    ''' <summary>
    ''' Maps each public member to its column, with a default value, width and caption. AN_RAGSOC
    ''' and DESCRIZIONE name the table they come from; those are the tables ComponiFromJoin adds as
    ''' joins.
    ''' </summary>
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        TrattaCampi(TIPO, ListFields, "DATAIN", DataIn, Now, 10, "Data Inizio")
        TrattaCampi(TIPO, ListFields, "DATAOUT", DataOut, Now, 10, "Data Fine")
        TrattaCampi(TIPO, ListFields, "DATAORD", DataOrd, Now, 10, "Data Prenotazione")
        TrattaCampi(TIPO, ListFields, "CLIENTE", Cliente, "", 5, "Cod.Cliente")
        TrattaCampi(TIPO, ListFields, "AN_RAGSOC", Cliente_Desc, "", 30, "Cliente", "AN_ANAG", , True)
        TrattaCampi(TIPO, ListFields, "RENTOBJ", RentObj, "", 4, "Cod." & GBL_RENTOBJ)
        TrattaCampi(TIPO, ListFields, "DESCRIZIONE", RentObj_Desc, "", 30, GBL_RENTOBJ, "NO_RENTOBJ", , True)
        TrattaCampi(TIPO, ListFields, "TOTALE", Totale, 0, 11, "Totale")
        TrattaCampi(TIPO, ListFields, "PAGATO", Pagato, 0, 11, "Pagato")
        TrattaCampi(TIPO, ListFields, "CALCPREZZOAUTO", CalcPrezzoAuto, True, 10, "Calcolo Prezzo Automatico")
        TrattaCampi(TIPO, ListFields, "CONFERMATO", Confermato, True, 10, "Confermato")
        TrattaCampi(TIPO, ListFields, "RIFFATT", RifFatt, 0, 32000, "")
        TrattaCampi(TIPO, ListFields, "RN_NOTE", Note, "", 32000, "Note")
        TrattaCampi(TIPO, ListFields, "OPTIONAL", Optionals, "", 32000, "Optionals")
        TrattaCampi(TIPO, ListFields, "OPERATORE", Operatore, "", 2, "")
        TrattaCampi(TIPO, ListFields, "DATAULTMOD", DataUltMod, Now, 10, "Data Ult.Mod.")

    End Sub

    ''' <summary>
    ''' Starts from NO_PRENOTAZIONI and lets ComponiFromJoin_TestLinkTable_Master add AN_ANAG on
    ''' CLIENTE = AN_COD, then NO_RENTOBJ on RENTOBJ, each time extending the running string, before
    ''' prefixing FROM.
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        Dim ret As String
        Dim sTable As String

        ret = Table

        sTable = "AN_ANAG"
        ret = ComponiFromJoin_TestLinkTable_Master(ret, sTable, Table & ".CLIENTE = " & sTable & ".AN_COD")

        sTable = "NO_RENTOBJ"
        ret = ComponiFromJoin_TestLinkTable_Master(ret, sTable, Table & ".RENTOBJ = " & sTable & ".RENTOBJ")

        ret = "FROM " & ret

        Return ret
    End Function
    ''' <summary>
    ''' Runs every check before deciding, so several messages can build up in ValidateError. The
    ''' result depends on ErroreValidazione setting ValidateOnError.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer

        ValidateOnError = False
        ValidateError = ""

        ' Any start date before the first day of 2001 fails, including an unset Date, whose year
        ' is 1.
        If DataIn < Conv("01/01/2001", VariantType.Date) Then ErroreValidazione("Data Inizio non valida")
        If Cliente = "" Then ErroreValidazione("Cliente mancante")
        If RentObj = "" Then ErroreValidazione(GBL_RENTOBJ & " mancante")

        If ValidateOnError Then
            Return ErrInt.NoValidate 'Errore Invalid Class
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Draws the next value of the RN counter in TA_PRGEST, stores it straight into W_Numero and
    ''' also returns it.
    ''' </summary>
    Private Function AssegnaProgr() As String

        'Numerazione CLI
        W_Numero = LeggiScriviTabellaProgressivi("TA_PRGEST", "RN", True)
        Return W_Numero
    End Function
    ''' <summary>
    ''' Runs during save. A booking without a number gets one here, and a number that is still zero
    ''' aborts with DbCommandFailed. On success it stamps the operator and modification time, then
    ''' falls through to the Integer default of 0.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer

        If W_Numero = Nothing Then
            W_Numero = AssegnaProgr()
        End If

        If W_Numero = Nothing Then
            Return ErrInt.DbCommandFailed  'Errore chiave primaria non trovata
        Else

            Operatore = GetSiglaOperatore()
            DataUltMod = Now

        End If

    End Function

    ''' <summary>
    ''' Creates or reopens the invoice numbered RifFatt. It sets the booking customer as both
    ''' billing and destination party, replaces the rows with lines built from the rented object,
    ''' the period and Totale, and saves the invoice.
    ''' </summary>
    Public Sub GeneraFattura()
        Dim fat As New FatturaClienti(RifFatt, True)
        Dim r As FattureCliente_Riga

        fat.CliForFat = Cliente
        fat.CambioCliForFat(Cliente)

        fat.CliForDest = Cliente
        fat.CambioCliForDest(Cliente)

        ' Clearing first makes a repeat call rewrite the invoice lines instead of adding to them.
        ClearCollection(fat.FattureCliente_Righe)

        r = New FattureCliente_Riga
        r.SetDefault()

        ' Reading the rented object here also refreshes RentObj_Desc on this booking.
        Dim ro As New RentObj(RentObj)

        RentObj_Desc = ro.Descrizione
        r.Prodotto.DescrArt = RentObj_Desc & " Cod." & RentObj

        fat.FattureCliente_Righe.Add(r)


        r.Prodotto.DescrArt = "Dal " + Conv(DataIn, VariantType.String) + " al " + Conv(DataOut, VariantType.String)
        ' Quantity 1 at price Totale, so the invoice amount equals the booking total as last
        ' computed or entered.
        r.Prodotto.Qta.Qta = 1
        r.Prodotto.Pre.Prezzo = Me.Totale

        fat.FattureCliente_Righe.Add(r)

        fat.Salva(True, Nothing, Nothing, 0, True)
        ' The number is recorded only for a new invoice, so later calls reopen the same invoice.
        If RifFatt = 0 Then
            RifFatt = fat.Numero
        End If

    End Sub

    ''' <summary>
    ''' Copies the list-view selection into Optionals before the base save writes the fields. A
    ''' nonzero NumInp overrides the booking number.
    ''' </summary>
    Public Function Salva(Optional ByVal NoVerify As Boolean = True, _
                        Optional ByVal DBM As DBMaster = Nothing, _
                        Optional ByVal LabelValidate As Object = Nothing, _
                        Optional ByVal NumInp As Long = Nothing, _
                        Optional ByVal SaveDetails As Boolean = Nothing) As Integer

        If NumInp <> Nothing Then
            W_Numero = NumInp
        End If

        ' Once invoiced, automatic pricing is switched off, so a later RentObj change no longer
        ' reprices the booking. An explicit CalcolaPrezzo(True) still would.
        If RifFatt > 0 Then
            CalcPrezzoAuto = False
        End If

        Call ScaricaListViewOptional()

        Salva_Start(NoVerify, DBM, LabelValidate)
        Return Salva_Stop(DBCLASS_ULTERR)


    End Function
    ''' <summary>
    ''' W_Numero is set between the Start and Stop steps because TrattaListaChiavi binds it as the
    ''' key of the row to delete.
    ''' </summary>
    Public Function Elimina(ByVal NumInp As Long, _
                            Optional ByVal DBM As DBMaster = Nothing, _
                            Optional ByVal DeleteDetails As Boolean = True, _
                            Optional ByVal LabelValidate As Object = Nothing) As Integer

        Elimina_Start(LabelValidate)
        W_Numero = NumInp

        Return Elimina_Stop(DBCLASS_ULTERR)

    End Function
    Public ReadOnly Property Numero() As Long
        Get
            Return W_Numero
        End Get
    End Property
    ''' <summary>
    ''' Builds a WinForms calendar grid with one row per rented object, limited to one category when
    ''' given. The first column holds code and description, then there is one column per day from
    ''' DataIn to DataOut. Each booking overlapping the period marks its days in the row; only its
    ''' first visible day shows the customer name and booking number.
    ''' </summary>
    Public Sub OLD_StatoPrenotazioni(ByVal ListView1 As ListView, _
                                Optional ByVal Categoria As String = "", _
                                Optional ByVal DataIn As Date = Nothing, _
                                Optional ByVal DataOut As Date = Nothing)

        Dim rd As DBReader

        ' Missing bounds default to the current calendar month.
        If DataIn = Nothing Then
            DataIn = New Date(Year(Now), Month(Now), 1)
        End If

        If DataOut = Nothing Then
            DataOut = UltimoDelMese(Month(Now), Year(Now))
        End If

        ' True when the range is exactly one whole month, e.g. the 1st to the 30th of a 30-day
        ' month. Day columns then become 29 wide with day-only headers, and the first header gets
        ' the month abbreviation and the last two digits of the year.
        Dim WDefaultMese As Boolean = False
        If DataIn.Day = 1 And _
           DataOut.Date = UltimoDelMese(DataIn.Month, DataIn.Year) Then
            WDefaultMese = True
        End If

        Dim cmdStr As String = ""
        cmdStr = "SELECT * "
        cmdStr = cmdStr & "FROM NO_RENTOBJ"
        Me.WhereClause = ""
        If Categoria <> "" Then
            Me.WhereClause = " WHERE CATEGORIA = " & CSQL(Categoria, ConvSQL.Testo, False)
        End If
        cmdStr = cmdStr & Me.WhereClause

        Dim WConNumRent As Boolean = False


        ListView1.View = View.Details
        ListView1.AllowColumnReorder = True
        If WConNumRent = True Then
            ListView1.CheckBoxes = True
        End If
        ListView1.FullRowSelect = True
        ListView1.GridLines = True

        Dim fontList1 As System.Drawing.Font
        fontList1 = New System.Drawing.Font(ListView1.Font, System.Drawing.FontStyle.Bold)
        ListView1.Font = fontList1

        ' Hands the query to the parent control when it exposes SelectCmd. Any other parent
        ' raises, and the error is ignored.
        Try
            CObj(ListView1.Parent).SelectCmd = cmdStr
        Catch ex As Exception

        End Try

        Try
            ListView1.Columns.Clear()
            Dim w_WidthCol As Integer
            w_WidthCol = 96
            If WConNumRent = True Then
                w_WidthCol = 20
            End If
            Dim w_desc As String = ""
            w_desc = GBL_RENTOBJ
            If WDefaultMese = True Then
                w_desc = w_desc & "/" & Mid(GetDescrizioneMese(DataIn.Month), 1, 3) & "." & Mid(DataIn.Year, 3, 2)
            End If

            ListView1.Columns.Add(w_desc, w_WidthCol, HorizontalAlignment.Left)

            Dim w_data As Date
            Dim w_IndexCol As Integer = 0
            Dim w_WidthCol2 As Integer

            ''' Inserisco le colonne dei giorni
            ''' 
            w_data = DataIn
            ' A column is added before the end test, so at least one day column exists even when
            ' DataOut precedes DataIn. w_IndexCol ends as the number of day columns.
            Do
                w_WidthCol2 = 55
                Dim w_desc2 As String = Mid(Conv(w_data, VariantType.String), 1, 5)
                If WDefaultMese Then
                    w_WidthCol2 = 29
                    w_desc2 = Mid(Conv(w_data, VariantType.String), 1, 2)
                End If
                w_IndexCol = w_IndexCol + 1
                ListView1.Columns.Add(w_desc2, w_WidthCol2, HorizontalAlignment.Left)
                w_data = w_data.AddDays(1)
                If w_data.Date > DataOut Then Exit Do
            Loop

            ListView1.Items.Clear()

            Dim w_IndexRiga As Integer = 0
            rd = New DBReader(, , cmdStr)

            ' Runs once per rented object, and a second reader fetches that object's bookings.
            Do While rd.Read

                Dim w_RENTOBJ As String = Conv(rd.FieldValue("RENTOBJ"), VariantType.String)
                Dim w_DESCRIZIONE As String = Conv(rd.FieldValue("DESCRIZIONE"), VariantType.String)

                Dim w_MainKeyField1 As String = w_RENTOBJ & " - " & w_DESCRIZIONE

                w_IndexRiga = w_IndexRiga + 1
                Dim w_list As New ListViewItem(CStr(Conv(w_MainKeyField1, VariantType.String)), 0)
                w_list.ForeColor = System.Drawing.Color.Black
                w_list.BackColor = System.Drawing.Color.LightBlue
                w_list.UseItemStyleForSubItems = False
                w_list.Checked = False

                ' Selects this object's bookings that start in the range, end in the range, or
                ' start before and end after it, i.e. every overlapping booking. For a range from
                ' the 10th to the 20th, a booking from the 5th to the 25th matches only through
                ' the third clause.
                cmdStr = "SELECT * "
                cmdStr = cmdStr & "FROM " & Me.Table & " "

                cmdStr = cmdStr & "WHERE RENTOBJ = " & CSQL(w_RENTOBJ, ConvSQL.Testo, False)
                cmdStr = cmdStr & " AND (DATAIN BETWEEN " & CSQL(Conv(DataIn, VariantType.Date), ConvSQL.Data, False) _
                                         & " AND " & CSQL(Conv(DataOut, VariantType.Date), ConvSQL.Data, False)
                cmdStr = cmdStr & " OR DATAOUT BETWEEN " & CSQL(Conv(DataIn, VariantType.Date), ConvSQL.Data, False) _
                                         & " AND " & CSQL(Conv(DataOut, VariantType.Date), ConvSQL.Data, False)
                cmdStr = cmdStr & " OR (DATAIN < " & CSQL(Conv(DataIn, VariantType.Date), ConvSQL.Data, False) _
                                         & " AND DATAOUT > " & CSQL(Conv(DataOut, VariantType.Date), ConvSQL.Data, False) & "))"

                Dim I As Integer
                Dim w_xxx As Integer = 0
                ' Indexed 1 to w_IndexCol by day offset, leaving element 0 unused. wArray1 holds
                ' the status letter and wArray2 the cell text.
                Dim wArray1(w_IndexCol) As String
                Dim wArray2(w_IndexCol) As String

                Dim rd2 As DBReader = New DBReader(, , cmdStr)
                Do While rd2.Read

                    w_data = Conv(rd2.FieldValue("DATAIN"), VariantType.Date)
                    Dim w_primavolta As Boolean = True
                    ' Walks the booking day by day from its own start and skips days before
                    ' DataIn. It stops at the earlier of the booking's end and DataOut, so no mark
                    ' falls outside the columns.
                    Do
                        If w_data.Date >= DataIn Then
                            Dim wDD As TimeSpan = w_data.Date.Subtract(DataIn.Date)
                            ' The column index is the number of days since DataIn plus one. A
                            ' booking day equal to DataIn lands in column 1, and two days later
                            ' lands in column 3.
                            w_xxx = wDD.Days + 1
                            If w_primavolta = True Then
                                Dim wReadAnag As AnagRead = GetAnagRead(Conv(rd2.FieldValue("CLIENTE"), VariantType.String))
                                wArray2(w_xxx) = wReadAnag.DatiAnag.RagSoc
                                wArray2(w_xxx) = wArray2(w_xxx) + " (#" + Conv(rd2.FieldValue("RN_NUMERO"), VariantType.String) + ")"
                                w_primavolta = False
                            End If

                            ' A second booking on an already marked day turns the cell into D,
                            ' whatever its confirmation. Otherwise the cell gets C when confirmed
                            ' and P when pending.
                            If wArray1(w_xxx) IsNot Nothing Then
                                wArray1(w_xxx) = "D"   'se già prenotato 1 doppia prenotazione
                            Else
                                If Conv(rd2.FieldValue("CONFERMATO"), VariantType.String) Then
                                    wArray1(w_xxx) = "C"
                                Else
                                    wArray1(w_xxx) = "P"
                                End If
                            End If

                        End If

                        w_data = w_data.AddDays(1)
                        If w_data.Date > Conv(rd2.FieldValue("DATAOUT"), VariantType.Date) Then Exit Do
                        If w_data.Date > DataOut Then Exit Do
                    Loop

                Loop
                rd2.Close()
                rd2 = Nothing

                ' White means free, yellow pending, red confirmed, and purple with white text an
                ' overlap. These per-cell colours show because UseItemStyleForSubItems was set to
                ' False.
                For I = 1 To w_IndexCol
                    Dim w_colBackO As System.Drawing.Color = System.Drawing.Color.White

                    Dim w_colFoO As System.Drawing.Color = System.Drawing.Color.Black
                    Select Case wArray1(I)
                        Case "P"
                            w_colBackO = System.Drawing.Color.Yellow
                        Case "C"
                            w_colBackO = System.Drawing.Color.Red
                        Case "D"
                            w_colBackO = System.Drawing.Color.Purple
                            w_colFoO = System.Drawing.Color.White
                    End Select
                    ' The cell text comes from wArray2, which is empty except on a booking's first
                    ' visible day.
                    w_list.SubItems.Add(Conv(wArray2(I), VariantType.String), w_colFoO, w_colBackO, w_list.Font)
                Next

                ListView1.Items.AddRange(New ListViewItem() {w_list})

            Loop

            rd.Close()
            rd = Nothing

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        ' Constructing the Log is what records the debug entry.
        Dim wLog As Log = New Log("Caricata ListView Stato Avanzamento Ordine. Oggetto " & Me.GetType.ToString, Log.LogType.DEBUG_OPERAZIONI_INTERNE)

    End Sub

    ''' <summary>
    ''' Draws the same calendar as OLD_StatoPrenotazioni on a WPF super list view, with three
    ''' differences. The grid is hidden while it loads, every booked day shows text, and several
    ''' bookings on one day are stacked on separate lines.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Sub StatoPrenotazioni_Wpf(ByVal UC_ListWiew As UCWPF_SuperListView, _
                                     Optional ByVal Categoria As String = "", _
                                     Optional ByVal DataIn As Date = Nothing, _
                                     Optional ByVal DataOut As Date = Nothing)

        Dim rd As DBReader

        ' Hidden during the row-by-row load and shown again at the end, even after a failure,
        ' since the catch does not leave the method.
        UC_ListWiew.ListView1.Visibility = Windows.Visibility.Hidden

        If DataIn = Nothing Then
            DataIn = New Date(Year(Now), Month(Now), 1)
        End If

        If DataOut = Nothing Then
            DataOut = UltimoDelMese(Month(Now), Year(Now))
        End If

        Dim WDefaultMese As Boolean = False
        If DataIn.Day = 1 And _
           DataOut.Date = UltimoDelMese(DataIn.Month, DataIn.Year) Then
            WDefaultMese = True
        End If

        Dim cmdStr As String = ""
        cmdStr = "SELECT * "
        cmdStr = cmdStr & "FROM NO_RENTOBJ"
        Me.WhereClause = ""
        If Categoria <> "" Then
            Me.WhereClause = " WHERE CATEGORIA = " & CSQL(Categoria, ConvSQL.Testo, False)
        End If
        cmdStr = cmdStr & Me.WhereClause

        Try

            Dim w_desc As String = ""
            w_desc = GBL_RENTOBJ
            If WDefaultMese = True Then
                w_desc = w_desc & "/" & Mid(GetDescrizioneMese(DataIn.Month), 1, 3) & "." & Mid(DataIn.Year, 3, 2)
            End If

            ' Resets the control, then adds a DescOgg column and day columns named C1, C2 and so
            ' on, so cells can later be addressed by those names and by column index.
            UC_ListWiew.SetControl(Nothing, False, False, "", "", Nothing, 0)
            UC_ListWiew.AddColumn("DescOgg", 200, "Descrizione " & GBL_RENTOBJ, GetType(String), True)


            Dim w_data As Date
            Dim w_IndexCol As Integer = 0
            Dim w_WidthCol As Integer

            ''' Inserisco le colonne dei giorni
            ''' 
            w_data = DataIn
            Do
                w_WidthCol = 55
                Dim w_desc2 As String = Mid(Conv(w_data, VariantType.String), 1, 5)
                If WDefaultMese Then
                    w_WidthCol = 29
                    w_desc2 = Mid(Conv(w_data, VariantType.String), 1, 2)
                End If
                w_IndexCol = w_IndexCol + 1
                UC_ListWiew.AddColumn("C" & CStr(w_IndexCol), w_WidthCol, w_desc2, GetType(String), True)

                w_data = w_data.AddDays(1)
                If w_data.Date > DataOut Then Exit Do
            Loop

            ' Lets pending UI messages run so the new columns render before the rows load.
            ClsB_Base.Form.DoEvents()

            Dim w_Index As Integer = 0
            rd = New DBReader(, , cmdStr)

            Do While rd.Read

                Dim w_RENTOBJ As String = Conv(rd.FieldValue("RENTOBJ"), VariantType.String)
                Dim w_DESCRIZIONE As String = Conv(rd.FieldValue("DESCRIZIONE"), VariantType.String)

                Dim w_MainKeyField1 As String = w_RENTOBJ & " - " & w_DESCRIZIONE

                w_Index = w_Index + 1
                ' The row is built on the control's underlying table, with DescOgg holding code
                ' and description.
                Dim w_RowWpf As DataRow = UC_ListWiew.table.NewRow()

                w_RowWpf("DescOgg") = Conv(w_MainKeyField1, VariantType.String)

                cmdStr = "SELECT * "
                cmdStr = cmdStr & "FROM " & Me.Table & " "

                cmdStr = cmdStr & "WHERE RENTOBJ = " & CSQL(w_RENTOBJ, ConvSQL.Testo, False)
                cmdStr = cmdStr & " AND (DATAIN BETWEEN " & CSQL(Conv(DataIn, VariantType.Date), ConvSQL.Data, False) _
                                        & " AND " & CSQL(Conv(DataOut, VariantType.Date), ConvSQL.Data, False)
                cmdStr = cmdStr & " OR DATAOUT BETWEEN " & CSQL(Conv(DataIn, VariantType.Date), ConvSQL.Data, False) _
                                        & " AND " & CSQL(Conv(DataOut, VariantType.Date), ConvSQL.Data, False)
                cmdStr = cmdStr & " OR (DATAIN < " & CSQL(Conv(DataIn, VariantType.Date), ConvSQL.Data, False) _
                                        & " AND DATAOUT > " & CSQL(Conv(DataOut, VariantType.Date), ConvSQL.Data, False) & "))"

                Dim I As Integer
                Dim w_xxx As Integer = 0

                ' Caches the last customer code and its company name, so consecutive days and
                ' consecutive bookings of the same customer read the customer record once.
                Dim w_ESTETTA As String = ""

                Dim w_DESCEST As String = ""

                Dim wArray1(w_IndexCol) As String
                Dim wArray2(w_IndexCol) As String

                Dim rd2 As DBReader = New DBReader(, , cmdStr)
                Do While rd2.Read

                    w_data = Conv(rd2.FieldValue("DATAIN"), VariantType.Date)

                    Do
                        If w_data.Date >= DataIn Then
                            Dim wDD As TimeSpan = w_data.Date.Subtract(DataIn.Date)
                            w_xxx = wDD.Days + 1
                            ' A Nothing cell is turned into a string first. A non-empty cell gets
                            ' a line break, so a second booking on that day appears on its own
                            ' line.
                            wArray2(w_xxx) = Conv(wArray2(w_xxx), VariantType.String)
                            If Conv(wArray2(w_xxx), VariantType.String) <> "" Then
                                wArray2(w_xxx) = wArray2(w_xxx) & vbCrLf
                            End If
                            If Conv(rd2.FieldValue("CLIENTE"), VariantType.String) <> w_ESTETTA Then
                                w_ESTETTA = rd2.FieldValue("CLIENTE")
                                Dim wReadAnag As AnagRead = GetAnagRead(Conv(rd2.FieldValue("CLIENTE"), VariantType.String))
                                w_DESCEST = wReadAnag.DatiAnag.RagSoc
                            End If
                            wArray2(w_xxx) = wArray2(w_xxx) + Conv(w_DESCEST, VariantType.String)
                            wArray2(w_xxx) = wArray2(w_xxx) + " (#" + Conv(rd2.FieldValue("RN_NUMERO"), VariantType.String) + ")"

                            If wArray1(w_xxx) IsNot Nothing Then
                                wArray1(w_xxx) = "D"   'se già prenotato 1 doppia prenotazione
                            Else
                                If Conv(rd2.FieldValue("CONFERMATO"), VariantType.String) Then
                                    wArray1(w_xxx) = "C"
                                Else
                                    wArray1(w_xxx) = "P"
                                End If
                            End If
                        End If

                        w_data = w_data.AddDays(1)
                        If w_data.Date > Conv(rd2.FieldValue("DATAOUT"), VariantType.Date) Then Exit Do
                        If w_data.Date > DataOut Then Exit Do
                    Loop

                Loop
                rd2.Close()
                rd2 = Nothing

                ' Row values are written before the row is added. Colouring comes after, because
                ' Cella_Colora addresses the row by index and Rows.Count - 1 is the row just
                ' added.
                For I = 1 To w_IndexCol
                    w_RowWpf("C" & CStr(I)) = Conv(Conv(wArray2(I), VariantType.String), VariantType.String)
                Next

                UC_ListWiew.table.Rows.Add(w_RowWpf)
                ClsB_Base.Form.DoEvents()

                For I = 1 To w_IndexCol
                    Dim w_colBackO As System.Windows.Media.Brush = System.Windows.Media.Brushes.Transparent
                    Dim w_colFoO As System.Windows.Media.Brush = System.Windows.Media.Brushes.Black

                    Select Case wArray1(I)
                        Case "P"
                            w_colBackO = System.Windows.Media.Brushes.Yellow
                        Case "C"
                            w_colBackO = System.Windows.Media.Brushes.Red
                        Case "D"
                            w_colBackO = System.Windows.Media.Brushes.Purple
                            w_colFoO = System.Windows.Media.Brushes.White
                    End Select

                    ' Free days keep the transparent default and stay unstyled. Only booked cells
                    ' get colours and the -5 margins.
                    If Not (w_colBackO Is System.Windows.Media.Brushes.Transparent) Then
                        UC_ListWiew.Cella_Colora(UC_ListWiew.table.Rows.Count - 1, I, w_colBackO, w_colFoO)
                        UC_ListWiew.Cella_Margine(UC_ListWiew.table.Rows.Count - 1, I, -5, , -5)
                    End If
                Next
            Loop
            rd.Close()
            rd = Nothing

        Catch ex As Exception
            Messaggio(ex.Message)
        End Try


        UC_ListWiew.ListView1.Visibility = Windows.Visibility.Visible

        Dim wLog As Log = New Log("Caricata ListView Stato Avanzamento Ordine. Oggetto " & Me.GetType.ToString, Log.LogType.DEBUG_OPERAZIONI_INTERNE)

    End Sub

    ''' <summary>
    ''' Copies the checked optionals from whichever list views are attached back into Optionals.
    ''' With none attached, Optionals is left as it is.
    ''' </summary>
    Private Sub ScaricaListViewOptional()

        If ListViewOptional IsNot Nothing Then
            Call ScaricaListViewForm_Optional()
        End If

        If ListViewWpfOptional IsNot Nothing Then
            Call ScaricaListViewWpf_Optional()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds Optionals from scratch, adding each checked item's text followed by CRLF. For
    ''' example, checked items A and B give A CRLF B CRLF.
    ''' </summary>
    Private Sub ScaricaListViewForm_Optional()

        Dim wList As ListViewItem
        Dim wNRighe As Integer

        Optionals = ""

        wNRighe = 0
        For Each wList In ListViewOptional.Items
            If wList.Checked Then
                Optionals = Optionals + Conv(wList.Text, VariantType.String) + vbCrLf
            End If
        Next


    End Sub

    ''' <summary>
    ''' Works like the WinForms copy but reads the Selezione and Optional columns. A row whose
    ''' values cannot be read is skipped by the empty catch.
    ''' </summary>
    Private Sub ScaricaListViewWpf_Optional()

        Dim wRowView As DataRowView

        Optionals = ""

        ' ListViewWpfOptional is an Object, so ListView1.Items is resolved at run time. DoEvents
        ' on each row keeps the UI responsive.
        For Each wRowView In ListViewWpfOptional.ListView1.Items
            ClsB_Base.Form.DoEvents()
            Try
                If Conv(wRowView("Selezione"), VariantType.Boolean) Then
                    Optionals = Optionals + Conv(wRowView("Optional"), VariantType.String) + vbCrLf
                End If
            Catch ex As Exception

            End Try
        Next

    End Sub

    ''' <summary>
    ''' Fills the attached list views with the optionals allowed for the current RentObj and checks
    ''' those already in Optionals. The constructor calls it, and so does the RentObj setter on
    ''' every change.
    ''' </summary>
    Public Sub CaricaListViewOptional()

        If ListViewOptional IsNot Nothing Then
            Call CaricaListViewForm_Optional()
        End If

        If ListViewWpfOptional IsNot Nothing Then
            Call CaricaListViewWpf_Optional()
        End If

    End Sub

    Private Sub CaricaListViewForm_Optional()

        Dim cmdStr As String = ""
        cmdStr = "SELECT * "
        ' The always-false base clause lets each allowed code be appended as OR OPTIONAL = code.
        ' If the rented object lists no optionals, the query returns no rows.
        cmdStr = cmdStr & "FROM NO_OPTIONAL WHERE 0 = 1 "

        Dim wRentObj As New RentObj(RentObj)
        Dim I As Integer = 0
        ' The rented object's Optionals memo lists the codes it allows, one per line. Blank lines
        ' are skipped.
        For I = 1 To NRigheCampoMemo(wRentObj.Optionals)
            Dim W_OptionalRentObj As String = Conv(RigaCampoMemo(wRentObj.Optionals, I), VariantType.String)
            If W_OptionalRentObj <> "" Then
                cmdStr = cmdStr & " OR OPTIONAL = " & CSQL(W_OptionalRentObj, ConvSQL.Testo, False)
            End If
        Next

        ' Checkboxes let the user tick optionals, and the checked state is what
        ' ScaricaListViewForm_Optional reads back.
        Dim WConNumRent As Boolean = True
        ListViewOptional.View = View.Details
        ListViewOptional.AllowColumnReorder = True
        If WConNumRent = True Then
            ListViewOptional.CheckBoxes = True
        End If
        ListViewOptional.FullRowSelect = True
        ListViewOptional.GridLines = True

        Dim fontList1 As System.Drawing.Font
        fontList1 = New System.Drawing.Font(ListViewOptional.Font, System.Drawing.FontStyle.Bold)
        ListViewOptional.Font = fontList1

        Try
            CObj(ListViewOptional.Parent).SelectCmd = cmdStr
        Catch ex As Exception

        End Try

        Try
            ListViewOptional.Columns.Clear()

            Dim w_WidthCol As Integer
            w_WidthCol = 120
            ListViewOptional.Columns.Add("Optional", w_WidthCol, HorizontalAlignment.Left)
            ListViewOptional.Columns.Add("Descrizione", 240, HorizontalAlignment.Left)

            ' Old items are cleared, so a RentObj change replaces the list rather than extending
            ' it.
            ListViewOptional.Items.Clear()

            Dim w_IndexRiga As Integer = 0
            Dim rd As DBReader
            rd = New DBReader(, , cmdStr)
            Do While rd.Read

                Dim w_Optional As String = Conv(rd.FieldValue("OPTIONAL"), VariantType.String)
                Dim w_DESCRIZIONE As String = Conv(rd.FieldValue("DESCRIZIONE"), VariantType.String)

                Dim w_list As New ListViewItem(CStr(Conv(w_Optional, VariantType.String)), 0)
                w_list.Checked = False

                ' An item is checked when its code matches any line of this booking's Optionals.
                ' Codes the object no longer allows are not listed, so the next copy back into
                ' Optionals drops them.
                For I = 1 To NRigheCampoMemo(Optionals)
                    If Conv(RigaCampoMemo(Optionals, I), VariantType.String) = w_Optional Then
                        w_list.Checked = True
                    End If
                Next

                w_list.SubItems.Add(w_DESCRIZIONE)

                ListViewOptional.Items.AddRange(New ListViewItem() {w_list})
            Loop

            rd.Close()
            rd = Nothing

        Catch ex As Exception
        End Try

    End Sub

    Private Sub CaricaListViewWpf_Optional()

        Dim cmdStr As String = ""
        cmdStr = "SELECT * "
        cmdStr = cmdStr & "FROM NO_OPTIONAL WHERE 0 = 1 "

        Dim wRentObj As New RentObj(RentObj)
        Dim I As Integer = 0
        For I = 1 To NRigheCampoMemo(wRentObj.Optionals)
            Dim W_OptionalRentObj As String = Conv(RigaCampoMemo(wRentObj.Optionals, I), VariantType.String)
            If W_OptionalRentObj <> "" Then
                cmdStr = cmdStr & " OR OPTIONAL = " & CSQL(W_OptionalRentObj, ConvSQL.Testo, False)
            End If
        Next

        Try

            Dim w_WidthCol As Integer
            w_WidthCol = 120
            ' Resets the WPF control and adds Optional, Descrizione and a Boolean Selezione
            ' column. ScaricaListViewWpf_Optional later reads these column names.
            ListViewWpfOptional.SetControl(Nothing, False, True, , , Nothing, 24)
            ListViewWpfOptional.AddColumn("Optional", w_WidthCol, "Optional", GetType(String))
            ListViewWpfOptional.AddColumn("Descrizione", 200, "Descrizione", GetType(String))
            ListViewWpfOptional.AddColumn("Selezione", 110, "Selezione", GetType(Boolean), True)

            Dim w_IndexRiga As Integer = 0

            Dim rd As DBReader
            rd = New DBReader(, , cmdStr)
            Do While rd.Read

                Dim w_Optional As String = Conv(rd.FieldValue("OPTIONAL"), VariantType.String)
                Dim w_DESCRIZIONE As String = Conv(rd.FieldValue("DESCRIZIONE"), VariantType.String)

                Dim w_row As DataRow
                w_row = ListViewWpfOptional.table.NewRow()
                w_row("Optional") = Conv(w_Optional, VariantType.String)
                w_row("Descrizione") = Conv(w_DESCRIZIONE, VariantType.String)
                w_row("Selezione") = Conv(False, VariantType.Boolean)

                For I = 1 To NRigheCampoMemo(Optionals)
                    If Conv(RigaCampoMemo(Optionals, I), VariantType.String) = w_Optional Then
                        w_row("Selezione") = Conv(True, VariantType.Boolean)
                    End If
                Next

                ListViewWpfOptional.table.Rows.Add(w_row)

            Loop

            rd.Close()
            rd = Nothing

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Assigning a different code reloads the optional lists and calls CalcolaPrezzo, which changes
    ''' Totale only when automatic pricing is on. Assigning the same code does nothing more.
    ''' </summary>
    Public Property RentObj() As String
        Get
            Return _RentObj
        End Get
        Set(ByVal Value As String)
            _RentObj = Value
            If _RentObj <> OldRentObj Then
                Call CaricaListViewOptional()
                OldRentObj = RentObj

                Call CalcolaPrezzo()

            End If
        End Set
    End Property

    ''' <summary>
    ''' Maps day number to discount, keyed by the GIORNI value as text. It is loaded on the first
    ''' price calculation and reused after that.
    ''' </summary>
    Private CollSconti As Collection = Nothing

    ''' <summary>
    ''' A duplicate GIORNI key makes Collection.Add throw. The empty catch then leaves the map
    ''' holding only the rows read before it.
    ''' </summary>
    Public Sub CaricaPeriodoSconti()
        CollSconti = New Collection
        ClearCollection(CollSconti)

        Dim rdScontiGiorni As DBReader
        Try
            rdScontiGiorni = New DBReader(, , "select * FROM NO_SCONTOGIORNI")
            Do While rdScontiGiorni.Read
                CollSconti.Add(Conv(rdScontiGiorni.FieldValue("SCONTO"), VariantType.Single),
                               Conv(rdScontiGiorni.FieldValue("GIORNI"), VariantType.String))
            Loop
            rdScontiGiorni.Close()
            rdScontiGiorni = Nothing
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns Totale. When neither automatic pricing nor the force flag is set, the stored value
    ''' comes back unchanged.
    ''' </summary>
    Public Function CalcolaPrezzo(Optional ByVal ForzaIlCalcolo As Boolean = False) As Double

        If CalcPrezzoAuto Or ForzaIlCalcolo Then

            ' Errors here are swallowed, so Totale and the trace may hold a partial sum.
            Try
                UltimoCalcoloPrezzo = ""

                If CollSconti Is Nothing Then
                    CaricaPeriodoSconti()
                End If
                ' Totale is rebuilt from zero, so any amount entered by hand is replaced.
                Totale = 0
                Dim WDataCurrent As Date = DataIn
                Dim WProgrDays As Integer = 0
                Dim wSconto As Single = 0

                Dim wRentObj As New RentObj(RentObj, True)

                ' One pass per day from DataIn through DataOut. The test follows the body, so at
                ' least one day is priced even when DataOut is earlier. For example, DataIn on the
                ' 1st and DataOut on the 3rd price three days and leave WProgrDays at 3.
                Do
                    WProgrDays = WProgrDays + 1
                    ' The base is the object's Costo, and each price period covering the day
                    ' applies in turn. A nonzero Prezzo replaces the price, a nonzero Sconto goes
                    ' through CalcolaImporto, and a nonzero Aumento is passed to it as a negated
                    ' Sc1.
                    Dim wPrezzo As Double = wRentObj.Costo
                    Dim W_RentObj_Prezzi As RentObj_Prezzi

                    For Each W_RentObj_Prezzi In wRentObj.Prezzis
                        If WDataCurrent >= W_RentObj_Prezzi.DaData And _
                           WDataCurrent <= W_RentObj_Prezzi.AData Then
                            If W_RentObj_Prezzi.Prezzo <> 0 Then wPrezzo = W_RentObj_Prezzi.Prezzo
                            If W_RentObj_Prezzi.Sconto <> 0 Then wPrezzo = CalcolaImporto(New GEA_Prezzi With {.Prezzo = wPrezzo, .Sc1 = W_RentObj_Prezzi.Sconto})
                            If W_RentObj_Prezzi.Aumento <> 0 Then wPrezzo = CalcolaImporto(New GEA_Prezzi With {.Prezzo = wPrezzo, .Sc1 = W_RentObj_Prezzi.Aumento * -1})
                        End If
                    Next

                    ' Looks up the discount for this day number. With no entry the lookup throws
                    ' and wSconto keeps the previous value, so the last matched discount carries
                    ' forward to later days.
                    Try
                        wSconto = CollSconti.Item(Conv(WProgrDays, VariantType.String))
                    Catch ex As Exception

                    End Try

                    ' A positive day discount applies after the period adjustments, on the already
                    ' adjusted price.
                    If wSconto > 0 Then wPrezzo = CalcolaImporto(New GEA_Prezzi With {.Prezzo = wPrezzo, .Sc1 = wSconto})

                    Totale = Totale + wPrezzo
                    ' Adds one trace line per day. For example, a second day priced 50 after a
                    ' first day of 50 reads GG.2 = 50 (Tot.Progr.100).
                    UltimoCalcoloPrezzo = UltimoCalcoloPrezzo & "GG." & CStr(WProgrDays) & " = " & CStr(wPrezzo) & " (Tot.Progr." & CStr(Totale) & ")" & vbCrLf

                    WDataCurrent = WDataCurrent.AddDays(1)
                    If WDataCurrent.Date > DataOut Then Exit Do
                Loop

                'OPTIONAL

                Try
                    ' The attached list views are read first, so optional charges follow the
                    ' current selection rather than the last saved memo.
                    ScaricaListViewOptional()

                    Dim cmdStr As String = ""
                    cmdStr = "SELECT * "
                    cmdStr = cmdStr & "FROM NO_OPTIONAL WHERE 0 = 1 "

                    Dim I As Integer = 0
                    For I = 1 To NRigheCampoMemo(Optionals)
                        Dim W_OptionalRentObj As String = Conv(RigaCampoMemo(Optionals, I), VariantType.String)
                        If W_OptionalRentObj <> "" Then
                            cmdStr = cmdStr & " OR OPTIONAL = " & CSQL(W_OptionalRentObj, ConvSQL.Testo, False)
                        End If
                    Next

                    Dim rdScontiGiorni As DBReader
                    rdScontiGiorni = New DBReader(, , cmdStr)
                    Do While rdScontiGiorni.Read
                        Dim wPrezzoOptional As Double
                        ' Each selected optional is charged its COSTO once per priced day. A cost
                        ' of 5 over 3 days adds 15.
                        wPrezzoOptional = Conv(rdScontiGiorni.FieldValue("COSTO"), VariantType.Double) * WProgrDays
                        Totale = Totale + wPrezzoOptional
                        UltimoCalcoloPrezzo = UltimoCalcoloPrezzo + _
                            "Opt." + Conv(rdScontiGiorni.FieldValue("OPTIONAL"), VariantType.String) + " = " + _
                            CStr(wPrezzoOptional) + " (Tot.Progr." + CStr(Totale) + ")" + vbCrLf
                    Loop
                    rdScontiGiorni.Close()
                    rdScontiGiorni = Nothing

                Catch ex As Exception

                End Try

            Catch ex As Exception

            End Try

        End If

        Return Totale

    End Function


End Class
