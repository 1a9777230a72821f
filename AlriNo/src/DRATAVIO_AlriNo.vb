Imports ClsB_Base.Global

''' <summary>
''' The program's own menu group (Archivi), loaded by BaseMenuWpf from ALRINO.EXE as an add-in.
''' StartForm also serves the codes the other parts pass through StartFormFromAssembly("AlriNo.exe", ...).
''' </summary>
Public Class DRATAVIO_AlriNo
    Implements ClsB_Base.Global.iBF_AddInModule

    Dim DRATAVIO_Command() As Global_AddInModule_Command

    Private Sub Set_DRATAVIO_Command()
        ' ReDim to a single element throws away the entries of any earlier call, so calling
        ' GetMenu_Wpf or SetMenu again rebuilds the list rather than growing it.
        ReDim DRATAVIO_Command(0)

        ' Each entry gives the caption, the code that StartForm receives, and a level. Level-2
        ' entries are listed right after the level-1 "MENU" entry they belong under. "MENU" itself
        ' has no Case in StartForm, so it would reach the "not found" message.
        Add_DRATAVIO_Command(DRATAVIO_Command, "Clienti e Fornitori", "ANAG11", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Articoli", "MAGA11", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Prodotti Assemblati", "MAGA11AS", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Listini e Promozioni", "MENU", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Listini", "LIST11", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Sconti", "LIST12", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Promozioni", "LIST13", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Quotazioni", "LIST14", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Provvigioni a Scaglioni", "LIST19", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Utenti e Permessi", "MENU", 1)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Utenti", "USER11", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Profili", "USER13", 2)
        Add_DRATAVIO_Command(DRATAVIO_Command, "Importazione Dati", "UTIL91", 1)

        ' Permissions are checked only once the whole array is built, so this call must stay after
        ' the last Add.
        VerPermit_DRATAVIO_Command(DRATAVIO_Command)
    End Sub

    Public Function GetMenu_Wpf(Mashall As Global_AddInModule_Marshall) As Global_AddInModule_Command() Implements iBF_AddInModule.GetMenu_Wpf
        Set_DRATAVIO_Command()
        ' The caller gets the same array that Comando later scans, so both see the same entries
        ' after VerPermit.
        GetMenu_Wpf = DRATAVIO_Command
    End Function

    Public Sub SetMenu(Menu As System.Windows.Forms.MenuItem, Treeview1 As System.Windows.Forms.TreeView, Mashall As Global_AddInModule_Marshall) Implements iBF_AddInModule.SetMenu
        Set_DRATAVIO_Command()
        ' Comando becomes the click handler of the built menu, and Me.ToString passes this class's
        ' full name.
        ClsB_Base.Form.SetBaseMenu_Menu(Menu, Treeview1, Me.ToString, DRATAVIO_Command, "&Archivi", AddressOf Comando, False)
    End Sub

    Public Function SetSearch(FormName As String, ExternalWhere As String, Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.SetSearch
        ' No search is offered: an empty string comes back for any form name.
        Return ""
    End Function

    Private Sub Comando(sender As Object, e As EventArgs)
        ' The scan starts at index 1, so element 0 left by the ReDim is never matched.
        For I As Integer = 1 To UBound(DRATAVIO_Command)
            ' The menu item's text is read late-bound and compared with each Description. No Exit
            ' follows a match, so every entry with that caption opens its form.
            If sender.text = DRATAVIO_Command(I).Description Then StartForm(DRATAVIO_Command(I).Command, "", Nothing)
        Next
    End Sub

    ''' <summary>
    ''' The result is "SAVED" only when a modal edit window closes with True. Every other path,
    ''' including an unknown code, returns "".
    ''' </summary>
    Public Function StartForm(FormName As String, Parameters As String, Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.StartForm
        ' The archives are the base of the program, so they open without a premium check.
        Dim NewRecord As Boolean = False
        ' "*NEW*" means a blank record: the parameters are emptied and the edit windows get
        ' NewRecord = True.
        If Parameters = "*NEW*" Then
            Parameters = ""
            NewRecord = True
        End If
        ' Parameters joined by ";" as the callers build them (GarroNor.ALRINO).
        Dim P() As String = Split(Conv(Parameters, VariantType.String, "") & ";;;;;;", ";")

        ' Codes are upper-cased, so "maga01" and "MAGA01" open the same window.
        Select Case UCase(FormName)
            Case "ANAG01"
                ' The edit windows take the whole Parameters string as the key, not P(0).
                Dim F As New AnagraficaWindow2(Parameters, NewRecord)
                If F.ShowDialog = True Then Return "SAVED"
            Case "ANAG11"
                ClsB_Base.GlobForm.LanciaWindow(New AnagListWindow, True, "")
            Case "MAGA01"
                Dim F As New ArticleEditWindow(Parameters, NewRecord)
                If F.ShowDialog = True Then Return "SAVED"
            Case "MAGA11"
                ClsB_Base.GlobForm.LanciaWindow(New ArticleListWindow, True, "")
            Case "MAGA11AS"
                ' The assembled-products list gets the unsplit string as well.
                ClsB_Base.GlobForm.LanciaWindow(New AssemblyProductListWindow(Parameters), True, "")
            Case "MAGA16"
                ClsB_Base.GlobForm.LanciaWindow(New AlternativeCodesWindow(P(0), P(1)), True, "")
            Case "BOMTREE"
                ' The tree of the article given (as the article window opens it).
                Dim F As New BomTreeWindow
                F.Codice = Parameters
                ClsB_Base.GlobForm.LanciaWindow(F, True, "")
            Case "LIST01"
                Dim PK As New LormeTo.Listino_Chiave
                ' "1;A100;C01;;EUR;" gives Tipo 1, CodArt "A100", CliFor "C01", Var "", Valuta
                ' "EUR" and no forced table.
                PK.Tipo = Conv(P(0), VariantType.Integer, "")
                PK.CodArt = P(1)
                PK.CliFor = P(2)
                PK.Var = P(3)
                PK.Valuta = P(4)
                PK.ForceTableName = P(5)
                Dim F As New PriceListWindow(PK, NewRecord)
                If F.ShowDialog = True Then Return "SAVED"
            Case "LIST11"
                Dim F As New PriceListWindow2
                ' Opened from the menu, Parameters is empty, so all three presets are "".
                F.ForceCodArt = P(0)
                F.ForceListino = P(1)
                F.ForceClifor = P(2)
                ClsB_Base.GlobForm.LanciaWindow(F, True, "")
            Case "LIST12"
                ClsB_Base.GlobForm.LanciaWindow(New DiscountListWindow, True, "")
            Case "LIST13"
                ClsB_Base.GlobForm.LanciaWindow(New PromotionListWindow, True, "")
            Case "LIST14"
                ClsB_Base.GlobForm.LanciaWindow(New QuotazioniListWindow, True, "")
            Case "LIST19"
                ClsB_Base.GlobForm.LanciaWindow(New CommissionTierWindow, True, "")
            Case "USER01"
                Dim F As New UserEditWindow(Parameters, NewRecord)
                If F.ShowDialog = True Then Return "SAVED"
            Case "USER11"
                ClsB_Base.GlobForm.LanciaWindow(New UserManagementWindow, True, "")
            Case "USER13"
                ClsB_Base.GlobForm.LanciaWindow(New ProfiliWindow, True, "")
            Case "UTIL01"
                Dim F As New CompanySettingsWindow
                ' The company settings result is not checked: this code always returns "".
                F.ShowDialog()
            Case "UTIL02"
                Dim F As New SettingsWindow
                ' The callers' sections: "*TABETI*" the labels (GarroNor.ALRINO), "*TABLISTE*" the lists (ClsB_Base Form).
                If Parameters = "*TABETI*" Then F.ImpostaTabEtichette()
                If Parameters = "*TABLISTE*" Then F.ImpostaTabListe()
                F.ShowDialog()
            Case "UTIL91"
                ClsB_Base.GlobForm.LanciaWindow(New ImportDataWindow, True, "")
            Case Else
                ' The message names this class so the unknown code can be traced to this add-in.
                Messaggio(Traduci("Comando non trovato nella classe") & " : " & Me.GetType.Name, "", True, False, False)
        End Select
        Return ""
    End Function

    Public Function DoSomething(ActionName As String, ActionObject As Object, Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.DoSomething
        ' No actions are handled: an empty string comes back for every name.
        Return ""
    End Function

End Class
