' Shows, for a chosen category and date range, a grid of rental objects and their bookings, and
' routes user actions to the booking and object edit windows. The Loaded handler builds the menu,
' wires the events, fills the category combo and sets the range to the current month. It then
' leaves the first grid load to the first MouseEnter. FGo fills UC_ListWiew through
' Rent.StatoPrenotazioni_Wpf, and each edit window closed with a True result calls FGo again.
' GestPren finds booking numbers in the selected row's cells by looking for the "(#" marker, and
' the period commands move the range by a whole month or by its own length.
Imports LormeTo
Imports ClsB_Base
Imports IxleTro
Imports ClsB_BaseUC
Imports ClsB_BaseUC_Gruppi
Imports GarroNor
Imports System.Data
Imports System.Windows

Public Class BookingStatusWindow
    Inherits System.Windows.Window

    'Parametri
    Private LANCIARE_FGO As Boolean = False
    Private Tipo_Estrazione As String = ""
    ''' <summary>
    ''' Public value that the Closed handler sets back to zero.
    ''' </summary>
    Public ProcessNumber As Integer = 0


    Private Sub RENT31_WPF_Closed(sender As Object, e As System.EventArgs) Handles Me.Closed
        ProcessNumber = 0
    End Sub


    '******************************************************************************
    '  EVENTI PRINCIPALI DELLA MASCHERA
    '******************************************************************************
    '******************************************************************************
    ' All'avvio della maschera
    '******************************************************************************
    Private Sub RENT31_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' GBL_RENTOBJ is the label of the rented object, also used in menu captions and messages;
        ' while it reads "OGGETTO", only admin users get the warning and the configuration call,
        ' and others go on loading.
        If GBL_RENTOBJ = "OGGETTO" Then
            If GBLUSER_ADMIN Then
                Messaggio("Non è ancora stato configurato l'oggetto di noleggio")
                Configurazione_AlriNo(False)
            End If
        End If

        '.....................................................................................inizializzazione maschera
        GlobalF35.SetWindow(Me, "Situazione Prenotazioni", True)

        '.....................................................................................verifichiamo il codice di identificazione
        GarroNor.GeaForm.VerificaCodiceIdentificazione()

        '..........................................................................................impostiamo la barra menu
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard)

        '................................................................................................impostiamo gli eventi
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        ' A click on a grid cell reaches LV_Selection_Cella with the cell's value.
        AddHandler UC_ListWiew.Selection_Click_Cella, AddressOf LV_Selection_Cella

        '.............................................................................................impostiamo le combobox
        Gea.SetComboBox_Categoria(ComboCategoria)

        '...........................................................................................impostiamo le date base
        DateTimeDaData.DateValue = DateSerial(Year(Now), Month(Now), 1)
        ' The range starts as a whole calendar month, which PeriodoPrec and PeriodoSucc treat as
        ' month mode.
        DateTimeAData.DateValue = UltimoDelMese(Month(Now), Year(Now))

        '.............................................................................................impostiamo la barra menu
        CreaBarraMenu()

        '................................................................................................impostiamo il tooltip
        If GetGBL_MSG_TOOLTIP_SHOW() Then
            PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione")
        End If

        ' The grid stays hidden and the load waits for MouseEnter, where LANCIARE_FGO makes FGo
        ' run once.
        UC_ListWiew.ListView1.Visibility = Visibility.Hidden
        LANCIARE_FGO = True
    End Sub

    Private Sub PRES11_WPF_ContentRendered(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Me.MouseEnter
        ' The flag is cleared before FGo runs, so later MouseEnter events do not reload the grid.
        If LANCIARE_FGO Then
            LANCIARE_FGO = False
            FGo(False, False)
        End If
    End Sub


    '******************************************************************************
    Sub CreaBarraMenu()
        '**********************************************************************************************************************PULSANTE FUNZIONI
        Dim MenuVocePreferiti As Windows.Controls.MenuItem
        '**************************************************************************************************************NUOVA PRENOTAZIONE
        MenuVocePreferiti = GlobalF35.Wpf_SetMenuItem("Funzioni")

        ' Besides the handler, the menu item gets the image, the owner window and the shortcut
        ' text.
        MenuVocePreferiti.Items.Add(GlobalF35.Wpf_SetMenuItem("Nuova Prenotazione", AddressOf NewPren, "New.png", "", AddressOf NewPren, Me, "Ctrl-N"))

        '*************************************************************************************************************LISTA PRENOTAZIONI
        MenuVocePreferiti.Items.Add(GlobalF35.Wpf_SetMenuItem("Gestione Prenotazioni", AddressOf GestPren_DaMenu, "", "", AddressOf GestPren_DaMenu, Me, "Alt-N"))

        ' These captions include GBL_RENTOBJ, so they follow the configured object label; they
        ' have no shortcut.
        MenuVocePreferiti.Items.Add(GlobalF35.Wpf_SetMenuItem("Nuovo :  " & GBL_RENTOBJ, AddressOf NewRentObj))
        MenuVocePreferiti.Items.Add(GlobalF35.Wpf_SetMenuItem("Gestione :  " & GBL_RENTOBJ, AddressOf GestRentObj))
        MenuVocePreferiti.Items.Add(GlobalF35.Wpf_SetMenuItem("Gestione altre tabelle Noleggio", AddressOf GestAltre))

        UC_MenuBar.AddMenu(MenuVocePreferiti)

        '**************************************************************************************************************************PULSANTI PERIODO
        MenuVocePreferiti = GlobalF35.Wpf_SetMenuItem("Periodo")
        MenuVocePreferiti.Items.Add(GlobalF35.Wpf_SetMenuItem("Precedente", AddressOf PeriodoPrec, "DELALL.png", "", AddressOf PeriodoPrec, Me, "Ctrl-P"))
        MenuVocePreferiti.Items.Add(GlobalF35.Wpf_SetMenuItem("Successivo", AddressOf PeriodoSucc, "SELEZALL.png", "", AddressOf PeriodoSucc, Me, "Ctrl-S"))

        UC_MenuBar.AddMenu(MenuVocePreferiti)
    End Sub


    '************************************************************************
    ' Esegue il caricamento mostrando un WaitCursor
    '************************************************************************
    Sub FGo(Optional LoadCollectionManager As Boolean = True, Optional ReloadDataSetOnly As Boolean = False)
        Me.Cursor = System.Windows.Input.Cursors.Wait

        Dim OBJRENT As New Rent

        ' The grid is rebuilt from the current category text and the two dates.
        OBJRENT.StatoPrenotazioni_Wpf(UC_ListWiew, ComboCategoria.Text, DateTimeDaData.DateValue, DateTimeAData.DateValue)

        Me.Cursor = Nothing
        ' An empty grid means there is no rental object yet, so the new-object window opens; if it
        ' is confirmed, FGo runs again.
        If UC_ListWiew.ListView1.Items.Count = 0 Then
            Messaggio("Prima di iniziare è necessario inserire un nuovo oggetto : " & GBL_RENTOBJ)
            NewRentObj()
        End If
    End Sub


    Sub GestPren_DaMenu()
        GestPren()
    End Sub
    '************************************************************************
    ' tasto dx del mouse su ListView
    '************************************************************************
    Sub LV_Selection_Cella(ByVal NRiga As Integer, ByVal NColo As Integer, ByVal NomeCampoColo As String, ByVal Value As Object)
        ' An empty cell is a free slot and starts a new booking; any other cell text goes to
        ' GestPren, which reads the booking lines out of it.
        If Conv(Value, VariantType.String) = "" Then
            NewPren()
        Else
            GestPren(Conv(Value, VariantType.String))
        End If
    End Sub


    Sub GestPren(Optional ValoreCella As String = "")
        Dim RW As DataRowView
        Dim I As Integer
        Dim S As String
        Dim K As Integer
        Dim J As Integer
        Dim MEMO As String
        Dim COLL As New Collection
        Dim SELEZ As String
        Dim SelDefault As String
        Dim NumPren As String

        ' Both branches below read the selected row, so exactly one row must be selected.
        If UC_ListWiew.ListView1.SelectedItems.Count <> 1 Then
            Messaggio("Selezionare la riga da gestire")
            Exit Sub
        End If
        Try
            RW = UC_ListWiew.ListView1.SelectedItem

            ClearCollection(COLL)
            SELEZ = ""
            SelDefault = "1"
            K = 0
            NumPren = ""
            ' With no cell value, every day column of the row is searched; otherwise only the
            ' given cell is searched.
            If ValoreCella = "" Then
                Dim DT As DataTable
                DT = UC_ListWiew.table

                Try
                    NumPren = Conv(RW.Item("DescOgg"), VariantType.String)

                    ' Takes DescOgg up to and including the first space: "AB12 Fiat" gives I = 5
                    ' and "AB12 "; with no space, I = 0 and the result is empty.
                    I = InStr(NumPren, " ")
                    NumPren = Conv(Mid(NumPren, 1, I), VariantType.String)

                Catch ex As Exception
                    Messaggio("Selezionare la riga da gestire")
                    Exit Sub
                End Try

                MEMO = ""
                Dim IND As Integer = 0
                ' Reads C1, C2 and so on until IND reaches Columns.Count - 1; with 32 columns it
                ' reads C1 through C31. If a read fails, ValoreCella keeps the previous value.
                Do
                    IND += 1
                    Try
                        ValoreCella = Conv(RW.Item("C" & IND), VariantType.String)
                    Catch ex As Exception

                    End Try
                    ' A cell whose whole text equals the last collected line is skipped, so a
                    ' one-line booking repeated over consecutive day columns is listed once.
                    If ValoreCella <> "" And MEMO <> ValoreCella Then
                        Dim NRIGHE As Integer = NRigheCampoMemo(ValoreCella)
                        Dim k1 As Integer
                        For k1 = 1 To NRIGHE
                            S = Conv(RigaCampoMemo(ValoreCella, k1), VariantType.String)
                            ' Only lines with "(#" count as bookings. The list shows the text
                            ' before the character in front of "(#": "Rossi (#123)" has J = 7 and
                            ' shows "Rossi".
                            J = InStr(S, "(#")
                            If J > 0 Then
                                K += 1
                                COLL.Add(S, CStr(K))
                                SELEZ = SELEZ & K & " - " & Mid(S, 1, J - 2) & vbCrLf
                                MEMO = S
                            End If
                        Next
                    End If
                    If IND >= DT.Columns.Count - 1 Then Exit Do
                Loop
            Else
                Dim NRIGHE As Integer = NRigheCampoMemo(ValoreCella)
                Dim k1 As Integer
                For k1 = 1 To NRIGHE
                    S = Conv(RigaCampoMemo(ValoreCella, k1), VariantType.String)
                    J = InStr(S, "(#")
                    If J > 0 Then
                        K += 1
                        COLL.Add(S, CStr(K))
                        SELEZ = SELEZ & K & " - " & Mid(S, 1, J - 2) & vbCrLf
                    End If
                Next
            End If

            ' K is the number of booking lines found; the collection keys are "1" to "K", so keys
            ' match positions.
            If K > 0 Then
                If COLL.Count > 1 Then
                    Dim XY As String
                    ' With several bookings the user types a list number, "1" by default. An empty
                    ' answer cancels, and a non-numeric or out-of-range number raises an error
                    ' that the outer Catch ends quietly.
                    XY = GlobalF35.Wpf_InputBox(SELEZ, "Selezione Prenotazione", SelDefault)
                    If XY = "" Then Exit Sub
                    K = Conv(XY, VariantType.Integer)
                Else
                    K = Conv(SelDefault, VariantType.Integer)
                End If
                NumPren = COLL.Item(K)
                Dim J1 As Integer
                J1 = InStr(NumPren, "(#")
                If J1 = 0 Then
                    NumPren = ""
                Else
                    ' The text from "(#" onward goes through Conv to Long; the number, stored back
                    ' as text, becomes the Long argument of GestionePren.
                    NumPren = Conv(Mid(NumPren, J1), VariantType.Long)
                End If
            Else
                Try
                    NumPren = Conv(RW.Item("DescOgg"), VariantType.String)

                    I = InStr(NumPren, " ")
                    NumPren = Conv(Mid(NumPren, 1, I), VariantType.String)
                Catch ex As Exception

                End Try
                ' Reached only when no "(#" line was found; the message names the object code
                ' taken from DescOgg.
                Messaggio(Traduci("Nessuna Prenotazione per") + " : " + Conv(NumPren, VariantType.String))
                Exit Sub
            End If

            GestionePren(NumPren, False)
        Catch ex As Exception

        End Try
    End Sub


    Sub NewPren()
        ' Booking number 0 together with IsInsert True opens the edit window for a new booking.
        GestionePren(0, True)
    End Sub


    Public Sub GestionePren(ByVal NumPren As Long, ByVal IsInsert As Boolean)
        Dim FINT As New RentEditWindow(NumPren, IsInsert)
        FINT.Owner = Me
        ' ShowDialog returns a nullable Boolean; only True reloads the grid, and cancelling or
        ' closing the window leaves it as it is.
        If FINT.ShowDialog = True Then
            FGo(False, True)
        End If

    End Sub


    Public Sub GestAltre(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim FF As New TABE00_WPF
        Dim RS As New NoleggioOptionals
        FF.CreateTable("Optionals", "NO_OPTIONAL", , "DESCRIZIONE", , RS)
        Dim RS1 As New NoleggioSconti
        FF.CreateTable("Sconti", "NO_SCONTOGIORNI", , "GIORNI", , RS1)
        FF = New TABE00_WPF
        ' The Optionals and Sconti tables are added to the instance that is then shown.
        FormGestioneTabelleNoleggi_Wpf(FF)
        FF.ShowDialog()

    End Sub


    ''' <summary>
    ''' F has no declared type, so the CreateTable calls are resolved at run time on whatever object
    ''' is passed.
    ''' </summary>
    Function FormGestioneTabelleNoleggi_Wpf(ByVal F) As Boolean
        Dim RS As New NoleggioOptionals
        F.CreateTable("Optionals", "NO_OPTIONAL", , "DESCRIZIONE", , RS)
        Dim RS1 As New NoleggioSconti
        F.CreateTable("Sconti", "NO_SCONTOGIORNI", , "GIORNI", , RS1)

    End Function


    Sub GestRentObj()
        If UC_ListWiew.ListView1.SelectedItems.Count <> 1 Then
            Messaggio("Selezionare la riga da gestire")
            Exit Sub
        End If
        Dim RW As DataRowView
        RW = UC_ListWiew.ListView1.SelectedItem
        Dim CODICEOGG As String = ""
        Try
            ' The object code is DescOgg up to its first space, as in GestPren; if reading it
            ' fails, the window still opens in edit mode with an empty code.
            CODICEOGG = Conv(RW.Item("DescOgg"), VariantType.String)
            Dim NPOS As Integer = InStr(CODICEOGG, " ")
            CODICEOGG = Conv(Mid(CODICEOGG, 1, NPOS), VariantType.String)
        Catch ex As Exception
            CODICEOGG = ""
        End Try
        GestioneRentObj(CODICEOGG, False)
    End Sub

    Sub NewRentObj()
        GestioneRentObj("", True)
    End Sub

    '************************************************************************
    ' Gestione dell'oggetto del noleggio
    '************************************************************************
    Public Sub GestioneRentObj(ByVal CodeSelected As String, ByVal IsInsert As Boolean)
        Dim FINT As New RentManagementWindow(CodeSelected, IsInsert)
        FINT.Owner = Me
        If FINT.ShowDialog = True Then
            FGo(False, True)
        End If

    End Sub

    Sub PeriodoPrec(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' TOT is the inclusive day count. A range that ends on the last day of its start month and
        ' spans at least 28 days is a whole month (TOT = 0). For 1–31 Mar the new range is 1 Feb
        ' to the end of Feb; for 10–16 Mar (TOT = 7) it is 3–9 Mar.
        Dim Periodo As System.TimeSpan = DateTimeAData.DateValue.Subtract(DateTimeDaData.DateValue)
        Dim TOT As Integer = Periodo.Days + 1
        If DateTimeAData.DateValue = UltimoDelMese(Month(DateTimeDaData.DateValue), Year(DateTimeDaData.DateValue)) Then
            If TOT >= 28 Then
                TOT = 0
            End If
        End If
        DateTimeAData.DateValue = DateTimeDaData.DateValue.AddDays(-1)
        If TOT = 0 Then
            DateTimeDaData.DateValue = DateSerial(Year(DateTimeAData.DateValue), Month(DateTimeAData.DateValue), 1)
        Else
            DateTimeDaData.DateValue = DateTimeDaData.DateValue.AddDays(TOT * -1)
        End If
        FGo()
    End Sub


    Sub PeriodoSucc(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Uses the same month test as PeriodoPrec. 1–31 Jan becomes 1 Feb to the end of Feb. 3–9
        ' Mar (TOT = 7) becomes 10–16 Mar, so a custom range keeps its length.
        Dim Periodo As System.TimeSpan = DateTimeAData.DateValue.Subtract(DateTimeDaData.DateValue)
        Dim TOT As Integer = Periodo.Days + 1
        If DateTimeAData.DateValue = UltimoDelMese(Month(DateTimeDaData.DateValue), Year(DateTimeDaData.DateValue)) Then
            If TOT >= 28 Then
                TOT = 0
            End If
        End If
        DateTimeDaData.DateValue = DateTimeAData.DateValue.AddDays(1)
        If TOT = 0 Then
            DateTimeAData.DateValue = UltimoDelMese(Month(DateTimeDaData.DateValue), Year(DateTimeDaData.DateValue))
        Else
            DateTimeAData.DateValue = DateTimeAData.DateValue.AddDays(TOT)
        End If
        FGo()
    End Sub

    ''' <summary>
    ''' The buttons reuse the menu handlers, which never read sender or e.
    ''' </summary>
    Private Sub BtnSucc_Click(sender As Object, e As RoutedEventArgs) Handles BtnSucc.Click
        PeriodoSucc(Me, Nothing)
    End Sub

    Private Sub BtnPrec_Click(sender As Object, e As RoutedEventArgs) Handles BtnPrec.Click
        PeriodoPrec(Me, Nothing)
    End Sub

End Class
