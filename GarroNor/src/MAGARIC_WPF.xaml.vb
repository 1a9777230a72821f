Imports System.ComponentModel
Imports System.Data.SqlClient
Imports ClsB_Base
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_BaseUC
Imports Microsoft.Win32
Imports LormeTo

Partial Public Class MAGARIC_WPF
    Public FormRicerca As Boolean = False
    ''' <summary>
    ''' Target control that receives the chosen code. SetSearch assigns it and GestioneRecord writes
    ''' its Text late-bound, so SetSearch must run before a row is picked.
    ''' </summary>
    Private TextOut = Nothing
    ''' <summary>
    ''' Field names handed to the Maga grid loaders on the plain path of LoadGrid, which is taken
    ''' when none of the giacenza, price or cost checkboxes is ticked.
    ''' </summary>
    Private SoloCampi() As String = {"MA_COD", "MA_DESCRI", "MA_CODBAR"}

    ''' <summary>
    ''' Turns the window into a lookup popup: it clears the filters, seeds them from the arguments,
    ''' locks the family filter where required, then loads the grid. Example: CodValue "AB" sets the
    ''' range "AB" to "ABzzz", so ComponiSELEZ emits a BETWEEN on MA_COD that catches codes starting
    ''' with AB.
    ''' </summary>
    Public Sub SetSearch(ByVal TextBoxOut As Object, Optional ByVal CodValue As String = "", Optional ByVal DescValue As String = "", Optional ByVal ExternalWhere As String = "")
        Me.FormRicerca = True
        Me.TextOut = TextBoxOut
        ' The filters are cleared first because GestioneRecord only hides the window, so the same
        ' instance can come back here with the previous search still filled in.
        txtDaCod.Text = "" : txtACod.Text = "" : TxtDaRagSoc.Text = "" : Me.SuperTextComandoSQL.TextBase = ""
        If CodValue <> "" Then
            txtDaCod.Text = CodValue : txtACod.Text = CodValue & "zzz"
        End If
        If DescValue <> "" Then TxtDaRagSoc.Text = DescValue
        ' ComponiSELEZ adds this text unchanged as an extra parenthesised AND condition.
        If ExternalWhere <> "" Then Me.SuperTextComandoSQL.TextBase = ExternalWhere

        ' Verifico presenza famiglie nei profili utente
        Form.SetComboBox_Value(Me.ComboFamiglia, "")
        ' The family combo is reset and unlocked. When the upper-cased company name contains
        ' either fixed string, the user is not an admin and their profile has a reference family,
        ' that family is forced and the combo is locked.
        Me.ComboFamiglia.IsEnabled = True
        If InStr(UCase(COMPANY_NAME), "VELTRASPED") > 0 Or InStr(UCase(COMPANY_NAME), "VELTRA'SPED") > 0 Then
            If GBLUSER_ADMIN = False Then
                If Gea.Profili_FamigliaDiRiferimento <> "" Then
                    Form.SetComboBox_Value(Me.ComboFamiglia, Gea.Profili_FamigliaDiRiferimento)
                    Me.ComboFamiglia.IsEnabled = False
                End If
            End If
        End If

        ' The popup is borderless, so dragging is done by MAGARIC_WPF_MouseLeftButtonDown.
        Me.UC_MenuBarPopup.DisableClose = True
        Me.WindowStyle = Windows.WindowStyle.None
        ' If the shadow effect fails, the exception is swallowed and the window shows without it.
        Try
            Dim myDropShadowEffect As New System.Windows.Media.Effects.DropShadowEffect
            Me.Effect = myDropShadowEffect
        Catch ex As Exception

        End Try

        ' External users get the panel with internal filters and the usual-supplier link hidden.
        If APPLICATION_ISEXTERNALUSER Then
            SoloCampi = {"MA_COD", "MA_DESCRI", "MA_CODBAR"}
            Me.PanelInternal.Visibility = Windows.Visibility.Collapsed
            Me.LinkTableForn.Visibility = Windows.Visibility.Collapsed
        End If

        ' The window is shown and DoEvents is called so it renders before the query. Passing True
        ' as the second argument makes the plain path reload only the data set.
        Me.Visibility = Windows.Visibility.Visible
        Form.DoEvents()
        LoadGrid(False, True)
    End Sub

    Private Sub MAGARIC_WPF_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
    End Sub
    Private Sub MAGARIC_WPF_Deactivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivated
    End Sub
    ''' <summary>
    ''' Sets the title, routes the menu bar's FSave to btnOk_Click and the list's Selection_Click to
    ''' LV_SelectionChanged, and fills the combos. It then restores the checkbox states saved by
    ''' LoadGrid, applies any parameters passed through GBL_W_PARAMETRI, and either loads the grid
    ''' or shows the waiting state.
    ''' </summary>
    Private Sub MAGARIC_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Call SetWindow(Me, "Ricerca Articoli", True)
        txtHeader.Text = Me.Title
        GeaForm.VerificaCodiceIdentificazione()
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_SelectionChanged
        Gea.SetComboBox_TipoArt(ComboTipoArt)
        Gea.SetComboBox_Famiglia(ComboFamiglia)
        Gea.SetComboBox_Categoria(ComboCategoria)
        ALRINO.SetLinkTables(LinkTableForn, GEA_SetLinkTable.Anag, "Fornitore Abituale", "", True, True)
        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, , , New LormeTo.Maga)
        ' Registro
        Dim PersonalTable2 As String
        Dim PersonalCampo21 As String
        Dim PersonalCampo22 As String
        Try
            ' LoadGrid stores each checkbox as its string form, so only the exact text "True"
            ' ticks the box. A missing key or a read error leaves it unticked.
            Dim MyDef As String : MyDef = Registry_Read(Registry.CurrentUser, "software\" & APPLICATION_NAME, "MAGARIC_CheckBoxGiac", Nothing)
            If MyDef = "True" Then CheckBoxGiac.IsChecked = True
        Catch ex As Exception
        End Try
        ' When the user may not see sale prices, the box is hidden and forced off, so LoadGrid
        ' never joins or shows list prices.
        If Not Gea.VisualizzaPrezziVendita Then
            CheckBoxPrezzo.Visibility = Windows.Visibility.Collapsed : CheckBoxPrezzo.IsChecked = False
        Else
            Try
                Dim MyDef As String : MyDef = Registry_Read(Registry.CurrentUser, "software\" & APPLICATION_NAME, "MAGARIC_CheckBoxPrezzo", Nothing)
                If MyDef = "True" Then CheckBoxPrezzo.IsChecked = True
            Catch ex As Exception
            End Try
        End If
        ' The same rule applies to purchase cost: with the box off, LoadGrid adds no cost or
        ' supplier columns.
        If Not Gea.VisualizzaPrezziAcquisto Then
            CheckBoxAcq.Visibility = Windows.Visibility.Collapsed : CheckBoxAcq.IsChecked = False
        Else
            Try
                Dim MyDef As String : MyDef = Registry_Read(Registry.CurrentUser, "software\" & APPLICATION_NAME, "MAGARIC_CheckBoxAcq", Nothing)
                If MyDef = "True" Then CheckBoxAcq.IsChecked = True
            Catch ex As Exception
            End Try
        End If

        ' Reads the first row of the tab-separated global: column 1 is the mode, columns 2 and 3
        ' are values. Example: "RICERCA", "", "bolt" fills the description filter with bolt.
        ' "ALTERNATIVE", "X1" sets the from-code to X1 and the to-code to the ALTERNATIVE marker.
        PersonalTable2 = CampoMemoRigaColonna(GBL_W_PARAMETRI, 1, 1, ControlChars.Tab)
        PersonalCampo21 = CampoMemoRigaColonna(GBL_W_PARAMETRI, 1, 2, ControlChars.Tab)
        PersonalCampo22 = CampoMemoRigaColonna(GBL_W_PARAMETRI, 1, 3, ControlChars.Tab)

        Select Case PersonalTable2
            Case "RICERCA"
                If PersonalCampo21 = "" And PersonalCampo22 <> "" Then TxtDaRagSoc.Text = PersonalCampo22
            Case "ALTERNATIVE"
                txtDaCod.Text = PersonalCampo21
                ' The to-code field carries the marker that ComponiSELEZ recognises as a request
                ' for substitute codes.
                txtACod.Text = "ALTERNATIVE"
            Case Else
        End Select
        ' Clearing the global makes the parameters apply to one opening only.
        GBL_W_PARAMETRI = ""
        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO Then
            LoadGrid(False, False)
        Else
            UC_ListWiew.SetGrigliaInAttesa()
        End If
    End Sub

    ''' <summary>
    ''' Sends an empty code to the target field and hides the window.
    ''' </summary>
    Public Sub FNewRecord()
        GestioneRecord("", True)
    End Sub
    ''' <summary>
    ''' Does the same as confirming a row but leaves DialogResult and GBL_W_CODICE_MODIFICATO
    ''' untouched.
    ''' </summary>
    Public Sub FOpenRecord()
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim MyDr As System.Data.DataRowView
            MyDr = UC_ListWiew.ListView1.SelectedItem
            LV_SelectionChanged(MyDr)
        Else
            Messaggio("Selezionare la riga da gestire")
        End If
    End Sub
    ''' <summary>
    ''' Runs from FSave and from a double-click. It writes the code to the target, records it in
    ''' GBL_W_CODICE_MODIFICATO and sets DialogResult to True.
    ''' </summary>
    Private Sub btnOk_Click()
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim MyDr As System.Data.DataRowView
            MyDr = UC_ListWiew.ListView1.SelectedItem
            LV_SelectionChanged(MyDr)
            GBL_W_CODICE_MODIFICATO = Conv(MyDr.Item("MA_COD"), vbString)
            Me.DialogResult = True
        Else
            Messaggio("Selezionare la riga da gestire")
        End If
    End Sub
    ''' <summary>
    ''' If the grid has no MA_COD column, Item throws, the error is swallowed and MyCod stays empty,
    ''' so the user is told to add the Code column to the displayed values.
    ''' </summary>
    Public Sub LV_SelectionChanged(ByVal DRV As System.Data.DataRowView)
        Dim MyCod As String = ""
        Try
            Try
                MyCod = Conv(DRV.Item("MA_COD"), vbString)

            Catch ex As Exception
            End Try
            If MyCod = "" Then
                Messaggio("Selezionare la colonna Codice da 'Lista Valori da Visualizzare' per potere eseguire questa funzione") : Exit Sub
            End If
            GestioneRecord(MyCod, False)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Hiding instead of closing keeps the instance alive for a later SetSearch, and clearing Owner
    ''' detaches it from the calling window.
    ''' </summary>
    Public Sub GestioneRecord(ByVal Cod As String, ByVal IsInsert As Boolean)

        Me.TextOut.Text = Cod
        Me.Owner = Nothing
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Builds only the WHERE clause. It starts with "WHERE 0 = 0" so every filter can simply append
    ''' " AND ...". LoadGrid passes False when it needs to insert GROUP BY before the ORDER BY.
    ''' </summary>
    Public Function ComponiSELEZ(Optional ByVal OrderBY As Boolean = True) As String
        Dim MySQL As String = ""
        MySQL = MySQL & "WHERE 0 = 0"
        ' Inactive articles are excluded unless CheckNonAttivi is ticked.
        If Not (Me.CheckNonAttivi.IsChecked) Then MySQL = MySQL & " AND MA_ANAG.MA_NONATTIVO = " & CSQL(False, ConvSQL.BOOL_CV)

        If Conv(txtDaCod.Text, vbString) <> "" Then
            ' With the marker, the article is read and an IN list is built with the code itself
            ' first, then each non-empty line of its substitution list. Example: code A1 with
            ' lines B2, blank and C3 gives IN over A1, B2 and C3, each quoted by CSQL.
            If Conv(txtACod.Text, vbString) = "ALTERNATIVE" Then
                Dim MyR = Gea.GetMagaRead(Conv(txtDaCod.Text, vbString))
                If Conv(MyR.LISTA_CodiciSostituzione, vbString) = "" Then
                    Messaggio("Non sono previsti codici alternativi a questo articolo")
                    MySQL = MySQL & " AND MA_ANAG.MA_COD = " & CSQL(Conv(txtDaCod.Text, vbString))
                Else
                    Dim MyListaSQL = CSQL(Conv(txtDaCod.Text, vbString)) & ", "
                    Dim MyNumRighe = NRigheCampoMemo(Conv(MyR.LISTA_CodiciSostituzione, vbString))
                    Dim MyIndice As Integer
                    For MyIndice = 1 To MyNumRighe
                        Dim MyCodAlt = Conv(RigaCampoMemo(Conv(MyR.LISTA_CodiciSostituzione, vbString), MyIndice), vbString)
                        If MyCodAlt <> "" Then MyListaSQL = MyListaSQL & CSQL(MyCodAlt) & ", "
                    Next
                    ' Removes the trailing ", ". The list never ends up empty because it always
                    ' starts with the code itself.
                    MyListaSQL = Mid(MyListaSQL, 1, Len(MyListaSQL) - 2)
                    MySQL = MySQL & " AND MA_COD IN (" & MyListaSQL & ") "
                End If
            Else
                ' A from-code together with a to-code gives an inclusive BETWEEN. A from-code
                ' alone gives a LIKE built by CSQL's third argument.
                If Conv(txtACod.Text, vbString) <> "" Then
                    MySQL = MySQL & " AND MA_ANAG.MA_COD BETWEEN " & CSQL(Conv(txtDaCod.Text, vbString))
                    MySQL = MySQL & " AND " & CSQL(Conv(txtACod.Text, vbString))
                Else
                    MySQL = MySQL & " AND MA_ANAG.MA_COD LIKE " & CSQL(Conv(txtDaCod.Text, vbString), , True)
                End If
            End If
        End If
        ' A description range uses BETWEEN on MA_DESCRI. A single value is matched with LIKE
        ' against description, additional description, short description and notes, joined by OR.
        If Conv(TxtDaRagSoc.Text, vbString) <> "" Then
            If Conv(TxtARagSoc.Text, vbString) <> "" Then
                MySQL = MySQL & " AND MA_ANAG.MA_DESCRI BETWEEN " & CSQL(Conv(TxtDaRagSoc.Text, vbString))
                MySQL = MySQL & " AND " & CSQL(Conv(TxtARagSoc.Text, vbString))
            Else
                MySQL = MySQL & " AND (MA_ANAG.MA_DESCRI LIKE " & CSQL(Conv(TxtDaRagSoc.Text, vbString), , True)
                MySQL = MySQL & " OR MA_ANAG.MA_DESAGG LIKE " & CSQL(Conv(TxtDaRagSoc.Text, vbString), , True)
                MySQL = MySQL & " OR MA_ANAG.MA_DESCRBREVE LIKE " & CSQL(Conv(TxtDaRagSoc.Text, vbString), , True)
                MySQL = MySQL & " OR MA_ANAG.MA_NOTE LIKE " & CSQL(Conv(TxtDaRagSoc.Text, vbString), , True)
                MySQL = MySQL & ") "
            End If
        End If
        Dim MyMACodBar As String = Conv(TxtCodBar.Text, vbString)
        If MyMACodBar <> "" Then
            ' A barcode matches either the main barcode or, through LIKE, the alternative EAN list
            ' field containing the code wrapped in angle brackets.
            MySQL = MySQL & " AND (MA_ANAG.MA_CODBAR = " & CSQL(MyMACodBar) : Dim MyFieldLista As String = CastNomeCampoMemo("MA_ANAG.MA_LISTA_EAN_ALT")
            MySQL = MySQL & " OR " & MyFieldLista & " LIKE " & CSQL("<" + Conv(MyMACodBar, vbString) + ">", , True) & ")"
        End If

        Dim MyTipoArt As String
        ' Each combo adds an equality filter only when it has a value.
        MyTipoArt = Form.GetComboBox_Value(ComboTipoArt)
        If MyTipoArt <> "" Then
            MySQL = MySQL & " AND MA_ANAG.MA_TIPO = " & CSQL(MyTipoArt)
        End If
        Dim MyFamiglia As String
        MyFamiglia = Form.GetComboBox_Value(ComboFamiglia)
        If MyFamiglia <> "" Then
            MySQL = MySQL & " AND MA_ANAG.MA_FAMIGLIA = " & CSQL(MyFamiglia)
        End If
        Dim MyCategoria As String
        MyCategoria = Form.GetComboBox_Value(ComboCategoria)
        If MyCategoria <> "" Then
            MySQL = MySQL & " AND MA_ANAG.MA_CATEG = " & CSQL(MyCategoria)
        End If
        Dim MyValue As String
        ' The supplier filter uses the code shown in the usual-supplier link.
        MyValue = LinkTableForn.TxtCod.Text
        If MyValue <> "" Then
            MySQL = MySQL & " AND MA_ANAG.MA_FORN = " & CSQL(MyValue)
        End If

        ' Free SQL typed in the super text, or passed as ExternalWhere, is appended as a
        ' parenthesised condition.
        MyValue = Conv(SuperTextComandoSQL.TextBase, vbString)
        If MyValue <> "" Then
            MySQL = MySQL & " AND (" & MyValue & ")"
        End If

        If OrderBY Then MySQL = MySQL & " ORDER BY MA_ANAG.MA_DESCRI"

        Return MySQL
    End Function

    ''' <summary>
    ''' Saves the three checkbox states for the next Loaded. If any of them is ticked, it builds its
    ''' own grouped SELECT with joins. Otherwise it hands the WHERE clause and SoloCampi to the Maga
    ''' loader.
    ''' </summary>
    Public Sub LoadGrid(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
        LoadCollectionManager = False
        Registry_Write(Registry.CurrentUser, "software\" & APPLICATION_NAME, "MAGARIC_CheckBoxGiac", Conv(CheckBoxGiac.IsChecked, vbString))
        Registry_Write(Registry.CurrentUser, "software\" & APPLICATION_NAME, "MAGARIC_CheckBoxPrezzo", Conv(CheckBoxPrezzo.IsChecked, vbString))
        Registry_Write(Registry.CurrentUser, "software\" & APPLICATION_NAME, "MAGARIC_CheckBoxAcq", Conv(CheckBoxAcq.IsChecked, vbString))
        Dim DB8 As New LormeTo.Maga
        Dim MySQL As String
        MySQL = ComponiSELEZ(True)
        If CheckBoxGiac.IsChecked Or CheckBoxPrezzo.IsChecked Or CheckBoxAcq.IsChecked = True Then
            Dim MySELECT As String = ""
            ' The clause is rebuilt without ORDER BY, since GROUP BY must come before it.
            MySQL = ComponiSELEZ(False)
            If CheckBoxGiac.IsChecked = True Then
                ' Only movements dated after the warehouse date plus one day are summed. The IS
                ' NULL arm keeps rows that have no joined movement.
                MySQL = MySQL & " AND (MM_MOV.MM_DATAMOV is null or MM_MOV.MM_DATAMOV >= " & CSQL(Conv(Gea.GetGBL_DATACH_MAGAZ().Date.AddDays(1), vbDate), ConvSQL.DateSerial) & ") "
            End If
            If CheckBoxPrezzo.IsChecked = True Then
                ' Restricts prices to list type 0, empty variant, euro currency and list number 1.
                ' Each IS NULL arm keeps articles that have no price row.
                MySQL = MySQL & " AND (LS_LIST.LS_TIPO is null or LS_LIST.LS_TIPO = " & CSQL(0, ConvSQL.Numero) & " ) "
                MySQL = MySQL & " AND (LS_LIST.LS_VAR is null or LS_LIST.LS_VAR = " & CSQL("") & " ) "
                MySQL = MySQL & " AND (LS_LIST.LS_VALUTA is null or LS_LIST.LS_VALUTA = " & CSQL(Gea.GBL_EURO) & " ) "
                MySQL = MySQL & " AND (LS_LIST.LS_NUMLIS is null or LS_LIST.LS_NUMLIS = " & CSQL(1, ConvSQL.Numero) & " ) "
            End If
            ' Grouping collapses one row per movement into one row per article. The price columns
            ' are added to the grouping because they are selected without an aggregate.
            MySQL = MySQL & " GROUP BY MA_ANAG.MA_COD, MA_ANAG.MA_DESCRI, MA_ANAG.MA_COSTO, MA_ANAG.MA_CODBAR, AN_ANAG.AN_RAGSOC"
            If CheckBoxPrezzo.IsChecked = True Then
                MySQL = MySQL & ", LS_PREZZO, LS_SC1, LS_SC2, LS_SC3"
            End If
            MySQL = MySQL & " ORDER BY MA_ANAG.MA_DESCRI"
            MySELECT = "MA_COD, MA_DESCRI, MA_COSTO, MA_CODBAR, AN_ANAG.AN_RAGSOC, "
            If Me.CheckBoxGiac.IsChecked = True Then
                ' Giacenza is total loaded minus total unloaded. Example: QC 10 and QS 4 give GIAC
                ' 6.
                Dim MyQC As String = "Sum(MM_MOV.MM_QTACAR)"
                Dim MyQS As String = "Sum(MM_MOV.MM_QTASCAR)"
                Dim MySelQC As String = MyQC & " AS QC "
                Dim MySelQS As String = MyQS & " AS QS "
                Dim MySelGiac As String = "(" & MyQC & " - " & MyQS & ") AS GIAC"
                MySELECT = MySELECT & MySelQC & ", " & MySelQS & ", " & MySelGiac & ", "
            End If
            If CheckBoxPrezzo.IsChecked = True Then
                Dim MyLS_Prezzo = "LS_PREZZO"
                Dim MyLS_SC1 = "LS_SC1"
                Dim MyLS_SC2 = "LS_SC2"
                Dim MyLS_SC3 = "LS_SC3"
                MySELECT = MySELECT & MyLS_Prezzo & ", " & MyLS_SC1 & ", " & MyLS_SC2 & ", " & MyLS_SC3 & ", "
            End If
            ' Strips the trailing ", ". The base column list always ends with one, so the cut is
            ' always safe.
            MySELECT = Mid(MySELECT, 1, Len(MySELECT) - 2)
            Dim MyJoin = "MA_ANAG"
            ' The supplier join is always made because AN_RAGSOC is in both the SELECT and the
            ' GROUP BY.
            MyJoin = DBCreaJoin(MyJoin, "AN_ANAG", "AN_ANAG.AN_COD = MA_ANAG.MA_FORN")
            If CheckBoxGiac.IsChecked = True Then
                MyJoin = DBCreaJoin(MyJoin, "MM_MOV", "MM_MOV.MM_CODART = MA_ANAG.MA_COD")
            End If
            If CheckBoxPrezzo.IsChecked = True Then
                Dim MySQL_W As String = ""
                MySQL_W = MySQL_W & "LS_LIST.LS_CODART = MA_ANAG.MA_COD"
                MyJoin = DBCreaJoin(MyJoin, "LS_LIST", MySQL_W)
            End If
            MySQL = "SELECT " & MySELECT & " FROM " & MyJoin & " " & MySQL
            ' The query runs through DBMaster, and its data set is bound to the list before the
            ' connection is closed.
            Dim DB9 As New ClsB_Base.DBMaster()
            DB9.Open("", , MySQL)
            UC_ListWiew.SetControl(DB9.DS, , , , , , 24)
            DB9.Close() : DB9 = Nothing
            ' Code and description are always shown. The other columns appear only for their
            ' ticked checkbox, even though cost and supplier are always selected.
            UC_ListWiew.AddColumn("MA_COD", 120, "Codice")
            UC_ListWiew.AddColumn("MA_DESCRI", 300, "Descrizione")
            If CheckBoxGiac.IsChecked = True Then
                UC_ListWiew.AddColumn("QC", 100, "Qta Caricata", GetType(Single))
                UC_ListWiew.AddColumn("QS", 100, "Qta Scaricata", GetType(Single))
                UC_ListWiew.AddColumn("GIAC", 100, "Giacenza", GetType(Single))
            End If
            If CheckBoxPrezzo.IsChecked = True Then
                UC_ListWiew.AddColumn("LS_PREZZO", 100, "Prezzo", GetType(Double), , , , , GetGBL_FORMAT_DOUBLE_S)
                UC_ListWiew.AddColumn("LS_SC1", 40, "Sc.1", GetType(Single))
                UC_ListWiew.AddColumn("LS_SC2", 40, "Sc.2", GetType(Single))
                UC_ListWiew.AddColumn("LS_SC3", 40, "Sc.3", GetType(Single))
            End If
            If CheckBoxAcq.IsChecked = True Then
                UC_ListWiew.AddColumn("MA_COSTO", 100, "Costo", GetType(Double), , , , , GetGBL_FORMAT_DOUBLE_S)
                UC_ListWiew.AddColumn("AN_ANAG.AN_RAGSOC", 200, "Fornitore Abituale")
            End If

            UC_ListWiew.SetGrigliaAttiva()
        Else
            ' On the plain path, SetSearch asks only for the data set to be reloaded, while other
            ' callers use the full grid load.
            If ReloadDataSetOnly Then
                DB8.LoadGridWpf_ReloadDataSet(UC_ListWiew, MySQL, SoloCampi)
            Else
                DB8.LoadGridWpf(UC_ListWiew, MySQL, SoloCampi, LoadCollectionManager)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Reruns the search with the current filters.
    ''' </summary>
    Public Sub RicercaVeloce()
        LoadGrid(False)
    End Sub


    ''' <summary>
    ''' Rebuilds the category list for the chosen family while keeping the category text already
    ''' entered.
    ''' </summary>
    Private Sub ComboFamiglia_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboFamiglia.SelectionChanged
        ' Riscrivo le categorie in base alla famiglia
        Dim MyStartCategoria As String = Conv(ComboCategoria.Text, vbString)
        Dim MyStartFamiglia As String = ""
        Try
            ' The family is read late-bound from SelectedValue. Any failure, such as having no
            ' selection, leaves it empty before the categories are rebuilt.
            MyStartFamiglia = Conv(ComboFamiglia.SelectedValue.text, vbString)
        Catch ex As Exception

        End Try
        Gea.SetComboBox_Categoria(ComboCategoria, MyStartFamiglia)
        ComboCategoria.Text = MyStartCategoria
    End Sub

    Private Sub txtDaCod_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        Dim MyValue As String = txtDaCod.Text
    End Sub

    ''' <summary>
    ''' Runs the search with the current filters.
    ''' </summary>
    Private Sub BtnOpen_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BtnOpen.Click
        LoadGrid(True)
    End Sub
    ''' <summary>
    ''' Lets the user drag the borderless window by any point.
    ''' </summary>
    Private Sub MAGARIC_WPF_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        Me.DragMove()
    End Sub

    ''' <summary>
    ''' A double-click confirms the selected row, the same as the save command.
    ''' </summary>
    Private Sub UC_ListWiew_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles UC_ListWiew.MouseDoubleClick
        btnOk_Click()
    End Sub
End Class
