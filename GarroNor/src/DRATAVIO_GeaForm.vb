Imports ClsB_Base
Imports ClsB_Base.Global
Imports LormeTo
Imports LormeTo.GeaPRM

''' <summary>
''' Add-in class of GarroNor.DLL: the program creates it by name (GarroNor.DRATAVIO_GeaForm) and
''' opens through StartForm the shared search and table windows of this library.
''' </summary>
Public Class DRATAVIO_GeaForm : Implements iBF_AddInModule

    Dim DRATAVIO_Command() As Global_AddInModule_Command 'Comandi del Add-In Module
    Private Sub Set_DRATAVIO_Command()
        ' ReDim without Preserve empties the array, so each call rebuilds the command list instead
        ' of appending to the one from an earlier menu request.
        ReDim DRATAVIO_Command(0)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Ricerca Anagrafiche", "ANAGRIC_WPF", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Ricerca Articoli", "MAGARIC_WPF", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Ricerca Matricole", "RICMATR", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Taglie e Colori", "TABE08E_WPF", 1)
        VerPermit_DRATAVIO_Command(DRATAVIO_Command)
    End Sub
    Public Function GetMenu_Wpf(ByVal Mashall As Global_AddInModule_Marshall) As Global_AddInModule_Command() Implements iBF_AddInModule.GetMenu_Wpf
        Call Set_DRATAVIO_Command()
        Return (DRATAVIO_Command)
    End Function
    Public Sub SetMenu(ByVal Menu As System.Windows.Forms.MenuItem, ByVal Treeview1 As System.Windows.Forms.TreeView, ByVal Mashall As Global_AddInModule_Marshall) Implements iBF_AddInModule.SetMenu
        Call Set_DRATAVIO_Command()
        ' Comando is the click handler for every entry added here, and Me.ToString passes the
        ' class's full type name.
        Call SetBaseMenu_Menu(Menu, Treeview1, Me.ToString, DRATAVIO_Command, "&Ricerche", AddressOf Comando, False)
    End Sub
    Public Function SetSearch(ByVal FormName As String, ByVal ExternalWhere As String, ByVal Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.SetSearch
        Return ("")
    End Function
    ''' <summary>
    ''' Comando scans from index 1 up to the last entry, so the slot at index 0 left by the ReDim is
    ''' never matched.
    ''' </summary>
    Private Sub Comando(ByVal sender As Object, ByVal e As EventArgs)
        Dim Ind As Integer
        For Ind = 1 To UBound(DRATAVIO_Command)
            ' Entries are matched by menu caption through a late-bound sender.text. The loop does
            ' not stop at a match, so two entries with the same description would each open a
            ' window.
            If sender.text = DRATAVIO_Command(Ind).Description Then Call StartForm(DRATAVIO_Command(Ind).Command, "", Nothing)
        Next Ind
    End Sub

    ''' <summary>
    ''' Search windows return the code chosen (empty when closed without a choice); Parameters
    ''' carries the article code for MAGASTAT and the customer code for RICMATR.
    ''' </summary>
    Public Function StartForm(ByVal FormName As String, ByVal Parameters As String, ByVal Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.StartForm
        If IsPremiumVersion(False, True, FormName) = False Then Return ""

        ' Cleared before every window opens, so a code left by an earlier call is not returned if
        ' this window does not set it.
        GBL_W_CODICE_MODIFICATO = ""
        ' UCase makes the name match regardless of case. MAGASTAT is not in the menu list and is
        ' reached only by calling StartForm directly.
        Select Case UCase(FormName)
            Case "ANAGRIC_WPF"
                Dim F As New ANAGRIC_WPF
                F.FormRicerca = True
                ' The shared code is returned only when the dialog closes with True. Otherwise
                ' control falls through to the final Return "".
                If F.ShowDialog = True Then Return GBL_W_CODICE_MODIFICATO
            Case "MAGARIC_WPF"
                Dim F As New MAGARIC_WPF
                F.FormRicerca = True
                If F.ShowDialog = True Then Return GBL_W_CODICE_MODIFICATO
            Case "MAGASTAT"
                Dim F As New MAGASTAT(Parameters)
                ' The MAGASTAT and TABE08E_WPF windows return no value, so these cases always end
                ' with "".
                F.ShowDialog()
            Case "RICMATR"
                Dim F As New RICMATR
                F.CustomerCode = Parameters
                If F.ShowDialog = True Then Return Conv(F.EleMatrSel, VariantType.String, "")
            Case "TABE08E_WPF"
                Dim F As New TableListWindow
                F.ShowDialog()
            Case Else
                Messaggio(Traduci("Comando non trovato nella classe") & " : " & Me.GetType.Name, "", True, False, False)
        End Select
        Return ""
    End Function
    Public Function DoSomething(ByVal ActionName As String, ByVal ActionObject As Object, ByVal Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.DoSomething
        Return ""
    End Function

End Class
