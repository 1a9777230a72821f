' Implements an add-in module contract through which the host builds a menu, opens editing windows
' by form code, asks for search filters and fills combo boxes by a keyed action name. Menu
' building and dispatch share the DRATAVIO_Command array: Set_DRATAVIO_Command rebuilds it,
' GetMenu_Wpf hands it back, and SetMenu turns its entries into WinForms menu items whose clicks
' reach Comando. Comando matches the clicked text back to an entry and passes it to
' Execute_AddInModule_Command. StartForm maps a form code to a dialog window and reports "SAVED"
' when the dialog confirms. DoSomething splits the action name into a fixed prefix and a key, then
' routes the key to a combo-box filler.
Option Strict Off
Option Explicit On

Imports ClsB_Base.Global
Imports LormeTo.Gea
Imports GarroNor
Imports ClsB_BaseUC_Gruppi

Public Class RentaRen
    Implements iBF_AddInModule

    ''' <summary>
    ''' Command table shared by the menu methods and Comando; every loop over it starts at index 1,
    ''' so slot 0 never becomes a menu item or a dispatch target.
    ''' </summary>
    Private DRATAVIO_Command() As Global_AddInModule_Command

#Region "Menu"
    ''' <summary>
    ''' Rebuilds the command table from scratch on each call, so GetMenu_Wpf and SetMenu never see
    ''' entries left over from an earlier call.
    ''' </summary>
    Private Sub Set_DRATAVIO_Command()
        ' ReDim without Preserve drops any previous entries and leaves one slot at index 0, so
        ' UBound is 0 and the loops that start at 1 do not run.
        ReDim DRATAVIO_Command(0)

        Try

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the command table before returning it, so the caller receives the array exactly as
    ''' Set_DRATAVIO_Command leaves it.
    ''' </summary>
    Public Function GetMenu_Wpf(ByVal Mashall As Global_AddInModule_Marshall) As Global_AddInModule_Command() Implements iBF_AddInModule.GetMenu_Wpf
        Set_DRATAVIO_Command()
        Return DRATAVIO_Command
    End Function

    ''' <summary>
    ''' Fills a WinForms menu from the command table; any exception is swallowed, so the menu can be
    ''' left partly filled with no error reported to the host.
    ''' </summary>
    Public Sub SetMenu(ByVal Menu As System.Windows.Forms.MenuItem, ByVal Treeview1 As System.Windows.Forms.TreeView, ByVal Mashall As Global_AddInModule_Marshall) Implements iBF_AddInModule.SetMenu
        Dim i As Integer
        Set_DRATAVIO_Command()

        Try
            ' Clearing first keeps repeated calls from stacking duplicate items under the same
            ' menu.
            Menu.MenuItems.Clear()

            Menu.Visible = True
            ' The ampersand makes the following letter the menu's access key in WinForms.
            Menu.Text = "&Archivi Base"

            For i = 1 To UBound(DRATAVIO_Command)
                ' Each item's caption is the command description, and that caption is the only
                ' link Comando has back to the command entry.
                Menu.MenuItems.Add(New System.Windows.Forms.MenuItem(DRATAVIO_Command(i).Description, AddressOf Comando))
            Next

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string for every form name and filter, so this module adds no search
    ''' condition.
    ''' </summary>
    Function SetSearch(ByVal FormName As String, ByVal ExternalWhere As String, ByVal Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.SetSearch
        Return ""
    End Function


    ''' <summary>
    ''' Menu click handler that finds the command by comparing the clicked item's caption with each
    ''' description.
    ''' </summary>
    Private Sub Comando(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim i As Integer

        For i = 1 To UBound(DRATAVIO_Command)
            ' sender.text is late-bound, which Option Strict Off permits; if two entries share a
            ' description, each matching entry is executed in turn.
            If sender.text = DRATAVIO_Command(i).Description Then
                Execute_AddInModule_Command(DRATAVIO_Command(i))
            End If
        Next
    End Sub

    ''' <summary>
    ''' The Select has only a Case Else, so every command shows the "not found" message with this
    ''' class's name; with no Return, the function yields Boolean's default False.
    ''' </summary>
    Private Function Execute_AddInModule_Command(ByVal Command As Global_AddInModule_Command) As Boolean
        Dim s As String

        s = Command.Command

        Select Case s

            Case Else
                ClsB_Base.Global.Messaggio(Traduci("Comando non trovato nella classe") & " : " & Me.GetType.Name)
        End Select
    End Function

#End Region

#Region "Gestione form"
    ''' <summary>
    ''' Opens the window for FormName; it returns "SAVED" only when a window's ShowDialog reports
    ''' True, and an empty string in every other case.
    ''' </summary>
    Function StartForm(ByVal FormName As String, ByVal Parameters As String, ByVal Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.StartForm
        Dim Risposta As String = "SAVED"
        Dim New_ As Boolean

        ' Clears the shared modified-code global before any window opens, so a caller reading it
        ' afterwards sees only what this call's window sets.
        GBL_W_CODICE_MODIFICATO = ""
        New_ = False
        ' A Parameters value of exactly "*NEW*" means create mode: the window then gets an empty
        ' key and New_ = True.
        If Parameters = "*NEW*" Then Parameters = "" : New_ = True

        Select Case FormName
            Case "ANAG11_WPF" ' elenco anagrafiche WPF
                ' Neither this branch nor TABE00_WPF checks a dialog result, so both fall through
                ' to the empty-string return.
                ALRINO.FormElencoAnagrafiche()

            Case "TABE00_WPF" 'Gestione Gruppi
                Dim myForm As New TABE00_WPF
                ALRINO.FormGestioneTabelle_Wpf(myForm)
                ' The redirect is set after the form has been prepared and before ShowDialog,
                ' because ShowDialog blocks until the window closes.
                myForm.TableName_Redirect = Parameters
                myForm.ShowDialog()


            Case "TABE08CD_WPF"
                ' This branch also accepts "*NEW*" inside a ";"-separated parameter string;
                ' Replace removes every occurrence of "*NEW*" from it before the window receives
                ' it.
                If ClsB_Base.Global.CampoMemoRigaColonna(Parameters, 1, 3, ";") = "*NEW*" Then Parameters = Parameters.Replace("*NEW*", "") : New_ = True
                ' Each Case is its own scope in VB, so declaring myForm again in every branch is
                ' legal and each branch can use a different window type.
                Dim myForm As New TableRecordEditWindow(Parameters, New_)
                ' A True result returns "SAVED" at once; False or no result leaves the Select and
                ' reaches the final empty-string return.
                If myForm.ShowDialog Then Return Risposta

            Case "TABE02TC_WPF"
                ' This window is built without Parameters or New_, so neither the key nor create
                ' mode reaches it.
                Dim myForm As New TaglieColoriWindow
                If myForm.ShowDialog Then Return Risposta

            Case "TABE08CC_WPF"
                Dim myForm As New BankAccountWindow(Parameters, New_)
                If myForm.ShowDialog Then Return Risposta

            Case "TABE08CAUCBI_WPF"
                Dim myForm As New Tabe08CaucBiEditor(Parameters, New_)
                If myForm.ShowDialog Then Return Risposta

            Case "TABE08CAUC_WPF"
                Dim myForm As New CausaleContabilitaWindow(Parameters, New_)
                If myForm.ShowDialog Then Return Risposta
            Case "TABE08CAUM_WPF"
                Dim myForm As New CausaleMagazzinoWindow(Parameters, New_)
                If myForm.ShowDialog Then Return Risposta
            Case "TABE08CCESP_WPF"
                Dim myForm As New FixedAssetCategoryForm(Parameters, New_)
                If myForm.ShowDialog Then Return Risposta
            Case "TABE08DALRIVIK_WPF"
                Dim myForm As New WorkCenterWindow(Parameters, New_)
                If myForm.ShowDialog Then Return Risposta
            Case "TABE08ES_WPF"
                Dim myForm As New ExemptionEditWindow(Parameters, New_)
                If myForm.ShowDialog Then Return Risposta
            Case "TABE08IMB_WPF"
                Dim myForm As New PackagingEditWindow(Parameters, New_)
                If myForm.ShowDialog Then Return Risposta
            Case "TABE08NA_WPF"
                Dim myForm As New NationEditWindow(Parameters, New_)
                If myForm.ShowDialog Then Return Risposta
            Case "TABE08NO_WPF"
                Dim myForm As New OptionalEditWindow(Parameters, New_)
                If myForm.ShowDialog Then Return Risposta

            Case "TABE08PA_WPF"
                Dim myForm As New PaymentEntryWindow(Parameters, New_)
                If myForm.ShowDialog Then Return Risposta
            Case "TABE08PC_WPF"
                Dim myForm As New Tabe08PcEditor(Parameters, New_)
                If myForm.ShowDialog Then Return Risposta
            Case "TABE08PCCEE_WPF"
                Dim myForm As New PianoCeeEditWindow(Parameters, New_)
                If myForm.ShowDialog Then Return Risposta
            Case "TABE08PG_WPF"
                Dim myForm As New Tabe08PgEditor(Parameters, New_)
                If myForm.ShowDialog Then Return Risposta
            Case "TABE08PRJ_WPF"
                Dim myForm As New ProjectWindow(Parameters, New_)
                If myForm.ShowDialog Then Return Risposta
            Case "TABE08TC_WPF"
                Dim myForm As New TipoCorrispettiviWindow(Parameters, New_)
                If myForm.ShowDialog Then Return Risposta
            Case "TABE08TF_WPF"
                Dim myForm As New InvoiceTypeEditWindow(Parameters, New_)
                If myForm.ShowDialog Then Return Risposta
            Case "TABE08TO_WPF"
                Dim myForm As New OrderTypeWindow(Parameters, New_)
                If myForm.ShowDialog Then Return Risposta
            Case "TABE08TUR_WPF"
                Dim myForm As New ShiftWindow(Parameters, New_)
                If myForm.ShowDialog Then Return Risposta
            Case "TABE08VA_WPF"
                Dim myForm As New CurrencyWindow(Parameters, New_)
                If myForm.ShowDialog Then Return Risposta
            Case "TABE08UWEB_WPF"
                Dim myForm As New ServiceUserWindow(Parameters, New_)
                If myForm.ShowDialog Then Return Risposta
            Case "TABE08VEICOLO_WPF"
                Dim myForm As New VehicleTypeWindow(Parameters, New_)
                If myForm.ShowDialog Then Return Risposta
            Case Else
                ' An unknown form code only shows a message, and the method then returns an empty
                ' string.
                ClsB_Base.Global.Messaggio("Gestione non prevista in Gea_Form.StartForm")

        End Select


        Return ""
    End Function

    ''' <summary>
    ''' Routes a keyed action to a combo-box filler; exceptions are swallowed and the result is
    ''' always an empty string.
    ''' </summary>
    Public Function DoSomething(ByVal ActionName As String, ByVal ActionObject As Object, ByVal Mashall As Global_AddInModule_Marshall) As String Implements iBF_AddInModule.DoSomething
        Try
            ' Mid takes the first 11 characters, the length of "SetComboBox"; a shorter or
            ' different prefix matches no Case and nothing happens.
            Select Case Mid(ActionName, 1, 11)
                Case "SetComboBox"
                    ' The key is everything after character 11. For example, "SetComboBoxTA_PAGAM"
                    ' gives "TA_PAGAM", which calls SetComboBox_Pagamento; a key not listed below
                    ' is ignored.
                    Select Case Mid(ActionName, 12)
                        Case "TA_GD_BILANCE" : SetComboBox_BILANCE(ActionObject)
                        Case "TA_CANALE" : SetComboBox_CanaleTX(ActionObject)
                        Case "TA_CATEG" : SetComboBox_Categoria(ActionObject, "")
                        Case "TA_CATEGCESP" : SetComboBox_CategoriaCespite(ActionObject)
                        Case "TA_CAUSCONT" : SetComboBox_CausaleCont(ActionObject)
                        Case "TA_CAUSALE" : SetComboBox_CausaleMagaz(ActionObject)
                        Case "AN_DALRIVIK" : SetComboBox_DALRIVIK(ActionObject)
                        Case "CV_COMPET" : SetComboBox_Competenze(ActionObject)
                        Case "PC_PIANOCONTI" : SetComboBox_Conti(ActionObject)
                        Case "PC_PIANOCEE" : SetComboBox_ContoCEE(ActionObject)
                        Case "TA_CONTOCORRENTE" : SetComboBox_ContoCorrente(ActionObject)
                        Case "CA_ANAG" : SetComboBox_Dipendente(ActionObject)
                        ' This key uses the generic filler, which gets the table name, the
                        ' description column and the code column explicitly.
                        Case "TA_CRM_TIPOASSISTENZA" : SetComboBox_Table(ActionObject, "TA_CRM_TIPOASSISTENZA", "TA_DESCRI", "TA_COD")
                        Case "TA_CRM_TIPOCONTATTO" : SetComboBox_CRM_TIPOCONTATTO(ActionObject)
                        Case "TA_CRM_TIPODIFETTO" : SetComboBox_CRM_TIPODIFETTO(ActionObject)
                        Case "TA_CRM_TIPOLAVORAZIONI" : SetComboBox_CRM_TIPOLAVORAZIONI(ActionObject)
                        Case "CV_DIPLOMA" : SetComboBox_Diploma(ActionObject)
                        Case "TA_VALUTA" : SetComboBox_Divisa(ActionObject)
                        Case "TA_ESENZ" : SetComboBox_Esenzione(ActionObject)
                        Case "TA_FAMIGLIA" : SetComboBox_Famiglia(ActionObject)
                        Case "TA_GD_DIPARTIMENTO" : SetComboBox_GRMERCEOLOGICO(ActionObject)
                        Case "TA_IMBALLI" : SetComboBox_IMBALLO(ActionObject)
                        Case "CV_LAUREA" : SetComboBox_Laurea(ActionObject)
                        Case "TA_LINEA" : SetComboBox_Linea(ActionObject)
                        Case "TA_PAGAM" : SetComboBox_Pagamento(ActionObject)
                        Case "TA_PORTO" : SetComboBox_Porto(ActionObject)
                        Case "TA_ASSENZE" : SetComboBox_Pres_Assenze(ActionObject)
                        Case "TA_OROLOGIO" : SetComboBox_Pres_Orologi(ActionObject)
                        Case "TA_QUAL" : SetComboBox_Pres_Qualifiche(ActionObject)
                        Case "TU_TURNI" : SetComboBox_Pres_Turni(ActionObject)
                        Case "TA_PROGETTI" : SetComboBox_Progetto(ActionObject)
                        Case "TA_REPARTO" : SetComboBox_Reparto(ActionObject)
                        Case "TA_RESA" : SetComboBox_Resa(ActionObject)
                        Case "TA_RUOLO" : SetComboBox_Ruolo(ActionObject)
                        Case "TA_STAGIONE" : SetComboBox_Stagione(ActionObject)
                        Case "TA_RICAMBIO" : SetComboBox_TipoArt(ActionObject)
                        Case "TA_TIPOCORRISPETTIVI" : SetComboBox_TipoCorrispettivo(ActionObject)
                        Case "TA_TIPOFATTURA" : SetComboBox_Tipofattura(ActionObject, "")
                        Case "TA_TIPOLOGIA" : SetComboBox_Tipologia(ActionObject)
                        Case "TA_TIPOLOGIACONTO" : SetComboBox_TipologiaConto(ActionObject)
                        Case "TA_TIPOORDINE" : SetComboBox_TipoOrdine(ActionObject, "")
                        Case "TA_UNMIS" : SetComboBox_UnMis(ActionObject)
                        Case "CV_VALLING" : SetComboBox_ValLing(ActionObject)
                        Case "MA_VARIANTI" : SetComboBox_Variante(ActionObject)
                        Case "TA_ZONA" : SetComboBox_Zona(ActionObject)
                    End Select

            End Select

        Catch ex As Exception
        End Try

        ' Reached after a successful fill and after a swallowed exception alike, so the caller
        ' cannot tell the two apart.
        Return ""
    End Function

#End Region

End Class
