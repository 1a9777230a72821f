Imports System.Windows.Forms
Imports ClsB_Base.Global
Imports ClsB_Base.Form
Imports LormeTo
Imports LormeTo.GeaPRM

''' <summary>
''' Add-in class of the sales module: the program loads MelviRo.DLL and creates MelviRo.MelviRo
''' (BaseMenuWpf.CaricaAddInModule, StartFormFromAssembly). Menu codes open the lists; StartForm
''' also opens the documents by key, as the callers pass them.
''' </summary>
Public Class MelviRo
    Implements iBF_AddInModule

    ''' <summary>
    ''' Command table shared by SetMenu, GetMenu_Wpf and Comando. Comando scans it from index 1, so
    ''' the slot created by ReDim (0) is never matched.
    ''' </summary>
    Dim DRATAVIO_Command() As Global_AddInModule_Command

    ''' <summary>
    ''' When False, the premium checks in Execute_AddInModule_Command run without showing their
    ''' messages. StartForm sets it to False only around its fallback call, then sets it back to
    ''' True.
    ''' </summary>
    Dim Execute_AddInModule_MostraMessaggio As Boolean = True

    Private Sub Set_DRATAVIO_Command()
        ' Discards the previous entries, so GetMenu_Wpf and SetMenu can both rebuild the table
        ' without duplicating commands.
        ReDim DRATAVIO_Command(0)

        ' The description is also the key Comando matches against the clicked item's text. Each
        ' code needs a Case in Execute_AddInModule_Command, otherwise the "command not found"
        ' message appears.
        Add_DRATAVIO_Command(DRATAVIO_Command, "Ordini Clienti", "ORDI11", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Stato Avanzamento Ordini", "ORDI32", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Richieste Offerte/Ordini", "ORDI18", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Documenti di Trasporto", "DDT11", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Genera Fatture", "DDT21", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Canoni Assistenza", "DDT06", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Importazione DDT", "DDT43", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Elenco Piano dei Conti", "CONT11", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Elenco Movimenti di Prima Nota", "CONT12", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Movimenti di Magazzino", "MAGA12", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Noleggi, Prestiti e Affitti", "RENT31", 1)

        VerPermit_DRATAVIO_Command(DRATAVIO_Command)
    End Sub

    Public Function GetMenu_Wpf(Mashall As Global_AddInModule_Marshall) As Global_AddInModule_Command() Implements iBF_AddInModule.GetMenu_Wpf
        Set_DRATAVIO_Command()
        ' The caller receives the same array the field holds, so it matches the table that later
        ' clicks are dispatched against.
        GetMenu_Wpf = DRATAVIO_Command
    End Function

    Public Sub SetMenu(Menu As System.Windows.Forms.MenuItem, Treeview1 As System.Windows.Forms.TreeView, Mashall As Global_AddInModule_Marshall) Implements iBF_AddInModule.SetMenu
        Set_DRATAVIO_Command()
        ' Comando is attached as the handler for every generated item. Me.ToString yields the
        ' class's full type name, because ToString is not overridden here.
        SetBaseMenu_Menu(Menu, Treeview1, Me.ToString, DRATAVIO_Command, "&Vendite", AddressOf Comando, False)
    End Sub

    Public Function SetSearch(FormName As String, ExternalWhere As String, Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.SetSearch
        ' Always returns an empty string, whatever form name or filter is passed.
        Return ""
    End Function

    Private Sub Comando(sender As Object, e As EventArgs)
        Dim I As Integer
        ' The scan is linear and late-bound on sender.text. If two entries shared a description,
        ' both commands would run.
        For I = 1 To UBound(DRATAVIO_Command)
            If sender.text = DRATAVIO_Command(I).Description Then
                Execute_AddInModule_Command(DRATAVIO_Command(I))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Menu clicks pass no Parameters. StartForm forwards its own Parameters string when a form
    ''' name is not one it handles. If either premium check fails, the function exits before any
    ''' window opens.
    ''' </summary>
    Private Function Execute_AddInModule_Command(Command As Global_AddInModule_Command, Optional Parameters As String = "") As Boolean

        If Not IsPremiumVersion(False, Execute_AddInModule_MostraMessaggio, Command.Command) Then
            Exit Function
        End If

        If Not IsPremiumVersion_AddInEnabled(Execute_AddInModule_MostraMessaggio, Command.Command) Then
            Exit Function
        End If

        ' ORDI11/ORDI32 take "A" (customers) or "P" (suppliers); the menu opens the customers' side.
        Dim AttiviPassivi As String = IIf(Parameters = "", "A", Parameters)

        Select Case Command.Command
            Case "ORDI11"
                ClsB_Base.GlobForm.LanciaWindow(New OrderListWindow(AttiviPassivi), True, "")

            Case "ORDI32"
                ClsB_Base.GlobForm.LanciaWindow(New OrderStatusWindow(AttiviPassivi), True, "")

            Case "ORDI18"
                ClsB_Base.GlobForm.LanciaWindow(New OrdersListWindow, True, "")

            Case "DDT11"
                ' "RIFORD=n" lists the delivery notes of order n.
                Dim RifNumOrd As Long = 0
                ' Mid is 1-based, so position 8 is the first character after the 7-character
                ' prefix. For example, "RIFORD=125" gives 125. Without the prefix, RifNumOrd stays
                ' 0.
                If Parameters.StartsWith("RIFORD=") Then RifNumOrd = Conv(Mid(Parameters, 8), VariantType.Long, 0)
                ClsB_Base.GlobForm.LanciaWindow(New DdtListWindow(RifNumOrd), True, "")

            Case "DDT21"
                ClsB_Base.GlobForm.LanciaWindow(New DdtInvoiceWindow, True, "")

            Case "DDT06"
                ClsB_Base.GlobForm.LanciaWindow(New MaintenanceFeesWindow, True, "")

            Case "DDT43"
                ClsB_Base.GlobForm.LanciaWindow(New DdtImportWindow, True, "")

            Case "CONT11"
                ClsB_Base.GlobForm.LanciaWindow(New ChartOfAccountsWindow, True, "")

            Case "CONT12"
                ClsB_Base.GlobForm.LanciaWindow(New JournalEntriesWindow, True, "")

            Case "MAGA12"
                ClsB_Base.GlobForm.LanciaWindow(New StockMovementsWindow, True, "")

            Case "RENT31"
                ClsB_Base.GlobForm.LanciaWindow(New BookingStatusWindow, True, "")

            Case Else
                ' Reached by any code missing from this Select, including unknown names forwarded
                ' by StartForm. The message is shown whatever the flag holds.
                Messaggio(Traduci("Comando non trovato nella classe") & " : " & Me.GetType.Name, "", True, False, False)

        End Select

    End Function

    Public Function StartForm(FormName As String, Parameters As String, Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.StartForm
        Dim ReturnForm As String
        Dim NewRecord As Boolean

        ' These checks always show their messages, unlike the flag-driven checks in
        ' Execute_AddInModule_Command.
        If Not IsPremiumVersion(False, True, FormName) Then
            Return ""
        End If

        If Not IsPremiumVersion_AddInEnabled(True, FormName) Then
            Return ""
        End If

        ' "SAVED" is returned only when an edit window closes with True.
        ReturnForm = "SAVED"
        GBL_W_CODICE_MODIFICATO = ""

        NewRecord = False
        ' "*NEW*" is emptied, so Split yields a single empty part and the key in P(0) converts to
        ' its default 0.
        If Parameters = "*NEW*" Then
            Parameters = ""
            NewRecord = True
        End If
        ' The callers pass several values joined by ";".
        Dim P() As String = Split(Parameters, ";")

        Select Case FormName

            Case "FATT01", "FATT01_WPF"
                ' Only P(0) is read here; any further ";" parts are ignored.
                Dim F As New InvoiceWindow(Conv(P(0), VariantType.Long, 0), NewRecord)
                If F.ShowDialog = True Then Return ReturnForm

            Case "DDT01", "DDT01_WPF", "DDT01-I"
                Dim F As New DdtDocumentWindow(Conv(P(0), VariantType.Long, 0), NewRecord)
                ' All three names open the same window; only "DDT01-I" sets TIPO_FORM to "I".
                If FormName = "DDT01-I" Then F.TIPO_FORM = "I"
                If F.ShowDialog = True Then Return ReturnForm

            Case "ORDI01", "ORDI01_WPF"
                Dim AttiviPassivi As String = "A"
                ' The second part picks the side, and a missing or empty part keeps "A". For
                ' example, "42;P" opens order 42 on the suppliers' side.
                If UBound(P) >= 1 AndAlso P(1) <> "" Then AttiviPassivi = P(1)
                Dim F As New CustomerOrderWindow(Conv(P(0), VariantType.Long, 0), NewRecord, AttiviPassivi)
                If F.ShowDialog = True Then Return ReturnForm

            Case "DDT01R"
                ' Document type; number; customer/supplier; currency.
                Dim F As New DocumentLineEntryWindow
                F.TipoDoc = Conv(P(0), VariantType.Integer, 0)
                ' The UBound guards let callers omit trailing parts. For example, "3;17" sets type
                ' 3 and number 17, and leaves CliFor and Valuta untouched.
                If UBound(P) >= 1 Then F.Numero = Conv(P(1), VariantType.Long, 0)
                If UBound(P) >= 2 Then F.CliFor = P(2)
                If UBound(P) >= 3 Then F.Valuta = P(3)
                If F.ShowDialog = True Then Return ReturnForm

            Case "DDT05"
                ' Customer; invoicing date (yyyymmdd); item; description; variant - fixed width.
                Dim PK As New LormeTo.Assistenza_Chiave
                ' All five parts are required. With fewer parts the window opens as a new record
                ' with an empty key, even if Parameters was not "*NEW*".
                If UBound(P) >= 4 Then
                    PK.CliFor = Trim(P(0))
                    PK.DataFatturazione = ConvAAAAMMGG_D(Trim(P(1)))
                    PK.CodArt = Trim(P(2))
                    PK.Descri = Trim(P(3))
                    PK.Var = Trim(P(4))
                Else
                    NewRecord = True
                End If
                Dim F As New ServiceInvoiceWindow(PK, NewRecord)
                If F.ShowDialog = True Then Return ReturnForm

            Case "MAGA02"
                Dim F As New StockMovementWindow(Conv(P(0), VariantType.Long, 0), NewRecord)
                If F.ShowDialog = True Then Return ReturnForm

            Case "CONT02"
                Dim F As New AccountingEntryWindow(Conv(P(0), VariantType.Long, 0), NewRecord)
                If F.ShowDialog = True Then Return ReturnForm

            Case "CONT01"
                ' CONT01 and RENT02 receive the whole Parameters string unsplit, so a key
                ' containing ";" reaches them intact.
                Dim F As New AccountEditWindow(Parameters, NewRecord)
                If F.ShowDialog = True Then Return ReturnForm

            Case "RENT01"
                Dim F As New RentEditWindow(Conv(P(0), VariantType.Long, 0), NewRecord)
                If F.ShowDialog = True Then Return ReturnForm

            Case "RENT02"
                Dim F As New RentManagementWindow(Parameters, NewRecord)
                If F.ShowDialog = True Then Return ReturnForm

            Case "FATT11"
                ' The customer-invoice list is BradaLio's window.
                Return StartFormFromAssembly("BradaLio.DLL", "FATT11", Parameters)

            Case Else
                ' Unknown names fall through to the list commands. For example, "DDT11" with
                ' "RIFORD=125" opens the delivery-note list for order 125. The flag is cleared so
                ' the repeated premium checks stay silent, since they were already checked with
                ' messages above.
                Execute_AddInModule_MostraMessaggio = False
                Dim W_Command As New Global_AddInModule_Command
                W_Command.Command = FormName
                Execute_AddInModule_Command(W_Command, Parameters)
                Execute_AddInModule_MostraMessaggio = True

        End Select

        ' Reached when a dialog closes without True, or after a forwarded command, so those
        ' callers always receive "".
        Return ""

    End Function

    Public Function DoSomething(ActionName As String, ActionObject As Object, Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.DoSomething
        ' Always returns an empty string, whatever action is named.
        Return ""
    End Function

End Class
