' Links a code text box to a description read from a database table. SetControl has to run first:
' it stores the table, the field names, the connection and the helper windows in the fields below,
' then runs the first lookup. Each action checks ControllaImpostazioni before it does anything.
' The lookup fills the description and raises CodChanged, CodChanged_Blank or CodChanged_NotFound.
' The code can be changed by typing, by the search windows or by the previous and next buttons,
' which move to the neighbouring record by description order.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports ClsB_Base

Partial Public Class UCWPF_LinkTable

    ''' <summary>
    ''' Only SetControl sets this to True. Until then ControllaImpostazioni fails, so every lookup,
    ''' scroll, search and manager action does nothing.
    ''' </summary>
    Private bSettato As Boolean = False
    '==========(Parametri Impostati)==========
    Friend _CN As Object
    ''' <summary>
    ''' SetControl fills these fields and every query reads them. The table and field names are
    ''' joined directly into the SQL text.
    ''' </summary>
    Friend _TableName As String = ""
    Friend _FieldCod As String = ""
    Friend _FieldDesc As String = ""
    Friend _ManagerForm As Object
    Friend _SearchForm As Object
    Friend _ManagerCls As Object
    ''' <summary>
    ''' A value of 0 turns the minimum-length check off. A positive value makes a shorter code show
    ''' an orange warning instead of being looked up.
    ''' </summary>
    Friend _CodeMinimalChar As Integer = 0
    ''' <summary>
    ''' Scorri adds this condition with AND, and it is passed to the generic search form. The
    ''' description lookup in TxtCod_TextChanged does not apply it.
    ''' </summary>
    Private cExternalWhere As String = ""


    '-----Eventi------------------
    'evento di PressKeyOnCod
    Public Event PressKeyOnCod(e As System.Windows.Input.KeyEventArgs)
    'evento al cambiamento del codice, si verifica sia nella digitazione manuale sia nel cambiamento tramite ricerca
    Public Event CodChanged(ByVal NewCode As String, ByVal DR As System.Data.DataRow)
    'evento se il codice è vuoto o zeri
    Public Event CodChanged_Blank()
    'evento se il codice non viene trovato
    Public Event CodChanged_NotFound(ByVal NewCode As String, ByVal DR As System.Data.DataRow)
    'evento se si ha una ricerca personalizzata
    Public Event PersonalSearch(ByVal TB As System.Windows.Forms.TextBox, ByVal cExternalWhere As String, ByRef ValueRit As Boolean)

    ''' <summary>
    ''' Impostazione dei parametri di ricerca
    ''' </summary>
    ''' <param name="TABNAME">Tabella di ricerca</param>
    ''' <param name="TABCODFIELD">Campo che contiene il codice</param>
    ''' <param name="TABFIELD">Campo da visualizzare</param>
    ''' <param name="DescriptionField">Descrizione del controllo, può essere vuota se non si vuole inserire la descrizione nel controllo</param>
    ''' <param name="ExternalWhere">Sql di selezione aggiuntivo</param>
    ''' <param name="MaxCodeLength">lunghezza massima del codice</param>
    ''' <param name="bBtnManegerVisible">se true viene visualizzato il tasto gestione</param>
    ''' <param name="bBtnSearchVisible">se true viene visualizzato il tasto di ricerca</param>
    Public Sub SetControl(ByVal TABNAME As String, ByVal TABCODFIELD As String, ByVal TABFIELD As String, Optional ByVal DescriptionField As String = "", Optional ByVal ExternalWhere As String = "", Optional ByVal CN As Object = Nothing, Optional ByRef ManagerForm As Object = Nothing, Optional ByRef SearchForm As Object = Nothing, Optional ByVal DefaultCodeValue As String = "", Optional ByVal MaxCodeLength As Integer = 0, Optional ByVal bBtnManegerVisible As Boolean = True, Optional ByVal bBtnSearchVisible As Boolean = True, Optional ByVal ManagerCls As Object = Nothing, Optional ByVal CodeMinimalChar As Integer = 0, Optional ByVal bBtnScrollVisible As Boolean = True)
        Txt_Desc.Background = Brushes.LightGray
        ' All settings are stored before the code is assigned and looked up below, because that
        ' lookup checks bSettato and the table and field names.
        bSettato = True
        _CN = CN
        _ManagerForm = ManagerForm
        _SearchForm = SearchForm
        _TableName = TABNAME
        _FieldCod = TABCODFIELD
        _FieldDesc = TABFIELD
        _ManagerCls = ManagerCls
        _CodeMinimalChar = CodeMinimalChar

        LabelDesc.Text = DescriptionField
        cExternalWhere = ExternalWhere

        ' Both extra buttons start hidden. The lookup shows them again only for a found MA_ANAG
        ' record.
        BtnAltreInfo.Visibility = Windows.Visibility.Hidden
        BtnAlternative.Visibility = Windows.Visibility.Hidden
        Txt_Cod.Text = DefaultCodeValue
        ' The handler is called directly after the assignment so that the description loads even
        ' when the default code leaves the text unchanged, for example an empty default on an
        ' empty box.
        TxtCod_TextChanged(Me, Nothing)

        'imposto i messaggi di testo
        'btn precedente
        BtnPrevious.ToolTip = Traduci("Precedente", GlobalLanguage.Italiano, True, True, False)
        BtnNext.ToolTip = Traduci("Successivo", GlobalLanguage.Italiano, True, True, False)
        BtnSearch.ToolTip = Traduci("Ricerca", GlobalLanguage.Italiano, True, True, False)
        BtnManager.ToolTip = Traduci("Gestione", GlobalLanguage.Italiano, True, True, False)
        BtnAltreInfo.ToolTip = Traduci("Info e Statistiche", GlobalLanguage.Italiano, True, True, False)
        BtnAlternative.ToolTip = Traduci("Cerca Alternative", GlobalLanguage.Italiano, True, True, False)
        ' Only MA_ANAG gets its own tooltip for the alternatives button; every other table keeps
        ' the generic one.
        Select Case UCase(_TableName)
            Case "MA_ANAG"
                BtnAlternative.ToolTip = Traduci("Cerca Aricolo Sostitutivo", GlobalLanguage.Italiano, True, True, False)
            Case Else
        End Select

        ' Any exception while resizing is swallowed, so the button visibility setup below still
        ' runs.
        Try
            If MaxCodeLength > 0 Then
                Txt_Cod.MaxLength = MaxCodeLength
                ' Each code character beyond seven adds 6 units. MaxCodeLength 10 gives cMargine
                ' 18: the code box grows by 18, the description box shrinks by 18 and moves 18 to
                ' the right, so the total width stays the same.
                If MaxCodeLength > 7 Then
                    'se la grandezza del codice è maggior della grandezza standard, aumento la grandezza del controllo
                    Dim cMargine As Integer = 6 * (MaxCodeLength - 7)
                    Txt_Cod.Width = Txt_Cod.Width + cMargine
                    Txt_Desc.Width = Txt_Desc.Width - cMargine
                    Txt_Desc.Margin = New Thickness(Txt_Desc.Margin.Left + cMargine, Txt_Desc.Margin.Top, Txt_Desc.Margin.Right, Txt_Desc.Margin.Bottom)
                End If

            End If
        Catch ex As Exception

        End Try

        ' The manager button is hidden if either the global setting or the caller disables it. The
        ' search and scroll buttons depend only on the arguments.
        If APPLICATION_LINKTABLE_BTNMANAGER_ENABLED = False Or bBtnManegerVisible = False Then BtnManager.Visibility = Windows.Visibility.Hidden
        If bBtnSearchVisible = False Then BtnSearch.Visibility = Windows.Visibility.Hidden
        If bBtnScrollVisible = False Then
            BtnPrevious.Visibility = Windows.Visibility.Hidden
            BtnNext.Visibility = Windows.Visibility.Hidden
        End If
    End Sub

    ''' <summary>
    ''' Public way to repeat the lookup for the current code. BtnManager_Click calls it after the
    ''' management window closes.
    ''' </summary>
    Public Sub LeggiDescrizione()
        TxtCod_TextChanged(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Resets the borders, tooltip and description, then takes one of three paths. An empty code
    ''' raises CodChanged_Blank. A code shorter than _CodeMinimalChar gets orange borders. Any other
    ''' code is queried, and CodChanged is raised when a description comes back; otherwise the
    ''' borders turn red and CodChanged_NotFound is raised.
    ''' </summary>
    Private Sub TxtCod_TextChanged(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs)
        ' Passing True keeps this silent when SetControl has not run yet. An empty table or field
        ' name still shows its message.
        If ControllaImpostazioni(True) = False Then Exit Sub
        BtnAlternative.Visibility = Windows.Visibility.Hidden
        BtnAltreInfo.Visibility = Windows.Visibility.Hidden
        TxtCod.BorderBrush = Brushes.Gray
        Txt_Desc.BorderBrush = Brushes.Gray
        Label_Desc.ToolTip = Nothing
        Txt_Desc.Text = ""

        If Txt_Cod.Text = "" Then
            RaiseEvent CodChanged_Blank()
        Else


            ' With _CodeMinimalChar 3, code "AB" gets orange borders and a tooltip, and no query
            ' or event runs; "ABC" goes on to the lookup.
            If _CodeMinimalChar > 0 And TxtCod.Text.Length < _CodeMinimalChar Then
                TxtCod.BorderBrush = Brushes.Orange
                Txt_Desc.BorderBrush = Brushes.Orange
                Label_Desc.ToolTip = Traduci("Attenzione !!", GlobalLanguage.Italiano, True, True, False) & " Nelle impostazioni è stato configurato che i codici devono essere almeno di " & _CodeMinimalChar & " caratteri"
            Else

                ' The background turns light gray during the query and is put back at the end of
                ' this branch.
                Dim this_background As Brush = TxtCod.Background
                TxtCod.Background = Brushes.LightGray
                Dim DR As DataRow = Nothing
                Try
                    ' MA_ANAG reads a whole row with the code, the description and
                    ' MA_LISTA_COD_ALT. Other tables read only the description, so DR stays
                    ' Nothing for them and CodChanged receives Nothing.
                    Select Case UCase(_TableName)
                        Case "MA_ANAG"

                            DR = LeggiTabella(_TableName, "WHERE " & _FieldCod & " = " & CSQL(Txt_Cod.Text, ConvSQL.Stringa, False), _FieldCod & "," & _FieldDesc & ",MA_LISTA_COD_ALT", Nothing, _CN)
                            If DR IsNot Nothing Then
                                ' When the row's code differs from the typed text as a string, the
                                ' box is given the row's code, so it shows the stored form.
                                If Conv(Txt_Cod.Text, VariantType.String, "") <> Conv(DR.Item(_FieldCod), VariantType.String, "") Then Txt_Cod.Text = Conv(DR.Item(_FieldCod), VariantType.String, "")
                                Txt_Desc.Text = Conv(DR.Item(_FieldDesc), VariantType.String, "")
                                BtnAltreInfo.Visibility = Windows.Visibility.Visible
                                ' The alternatives button appears only when MA_LISTA_COD_ALT is
                                ' not empty.
                                If Conv(DR.Item("MA_LISTA_COD_ALT"), VariantType.String, "") <> "" Then BtnAlternative.Visibility = Windows.Visibility.Visible
                            End If
                            ' Exit Try skips the generic query below, which would otherwise
                            ' overwrite the MA_ANAG description.
                            Exit Try
                        Case Else
                    End Select

                    ' For any other table the value returned for the description field goes
                    ' straight into Txt_Desc.
                    Txt_Desc.Text = LeggiTabella(_TableName, "WHERE " & _FieldCod & " = " & CSQL(Txt_Cod.Text, ConvSQL.Stringa, False), _FieldDesc, Nothing, _CN)
                Catch ex As Exception

                End Try
                ' Whether a description is present decides found or not found. A matching row with
                ' an empty description therefore takes the not-found path.
                If Txt_Desc.Text <> "" Then
                    'l'ho trovata, raise dell'evento per l'entrata dell'articolo
                    Try
                        ' Exceptions from subscribers are caught here so that the background is
                        ' still restored below.
                        RaiseEvent CodChanged(Txt_Cod.Text, DR)
                    Catch ex As Exception
                        Dim a = ""
                    End Try
                Else
                    'non trovato 
                    If TxtCod.Text.Length > 0 Then

                        TxtCod.BorderBrush = Brushes.Red
                        Txt_Desc.BorderBrush = Brushes.Red
                        Label_Desc.ToolTip = "Registrazione non trovata"

                        Try
                            ' DR is Nothing when no MA_ANAG row matched. It is the row itself when
                            ' the row exists but its description is empty.
                            RaiseEvent CodChanged_NotFound(Txt_Cod.Text, DR)
                        Catch ex As Exception
                            Dim a = ""
                        End Try
                    End If
                End If
                ' Restored on both the found and the not-found path. The blank and too-short paths
                ' never changed the background.
                TxtCod.Background = this_background
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns False when SetControl has not run or when the table, code field or description field
    ''' is empty, with a message for each case. nomsg silences only the not-run case.
    ''' </summary>
    Private Function ControllaImpostazioni(Optional nomsg As Boolean = False) As Boolean
        If bSettato = False Then
            If nomsg = False Then Messaggio("SetControl non eseguito", "", True, False, False)
            Return False
        End If
        If _TableName = "" Then
            Messaggio("Tabella Ricerca non impostato", "", True, False, False)
            Return False
        End If
        If _FieldCod = "" Then
            Messaggio("Campo Codice non impostato", "", True, False, False)
            Return False
        End If
        If _FieldDesc = "" Then
            Messaggio("Campo Descrizione non impostato", "", True, False, False)
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Stops a second scroll from starting before the previous Scorri call has returned. It is
    ''' reset after Scorri returns.
    ''' </summary>
    Dim bScorrimentoAbilitato As Boolean = True
    Private Sub BtnPrevious_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If ControllaImpostazioni() = False Then Exit Sub
        If bScorrimentoAbilitato = False Then Exit Sub
        bScorrimentoAbilitato = False
        Scorri(False)
        bScorrimentoAbilitato = True
    End Sub

    Private Sub BtnNext_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If ControllaImpostazioni() = False Then Exit Sub
        If bScorrimentoAbilitato = False Then Exit Sub
        bScorrimentoAbilitato = False
        Scorri(True)
        bScorrimentoAbilitato = True
    End Sub

    ''' <summary>
    ''' Opens the statistics window only for MA_ANAG, and only when ManagerCls is a DBClass with a
    ''' search window name. Every other case, including an exception, ends at the message below.
    ''' </summary>
    Private Sub BtnAltreInfo_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If ControllaImpostazioni() = False Then Exit Sub
        Dim CODICE_OLD As String = Txt_Cod.Text
        Dim DESC_OLD As String = Txt_Desc.Text
        Try
            If _ManagerCls IsNot Nothing Then
                ' This is a direct assignment from Object, so a ManagerCls that is not a DBClass
                ' throws here and ends in the Catch.
                Dim cDBWindow As DBClass = _ManagerCls
                If Conv(cDBWindow.Windowricerca_Nome, VariantType.String, "") <> "" Then
                    Select Case UCase(_TableName)
                        Case "MA_ANAG"
                            Dim cRet As String = StartFormFromAssembly(cDBWindow.WindowGestione_DLL, "MAGASTAT", TxtCod.Text)
                            Exit Sub
                    End Select
                End If

            End If
        Catch ex As Exception

        End Try
        Messaggio("Operazione non consentita", "", True, False, False)
    End Sub

    Private Sub BtnAlternative_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' GBL_W_PARAMETRI holds the mode, code and description separated by tabs. Only the DBClass
        ' search window receives it in Ricerca; the generic search form is passed the code and
        ' description directly.
        GBL_W_PARAMETRI = "ALTERNATIVE" & vbTab & TxtCod.Text & vbTab & TxtDesc.Text & vbTab
        Ricerca()
    End Sub

    Private Sub BtnSearch_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        GBL_W_PARAMETRI = "RICERCA" & vbTab & TxtCod.Text & vbTab & TxtDesc.Text & vbTab
        Ricerca()
    End Sub


    ''' <summary>
    ''' Opens the search: the DBClass's search window when ManagerCls names one (it reads
    ''' GBL_W_PARAMETRI), else the generic search on the table. A code chosen there replaces the
    ''' current one.
    ''' </summary>
    Private Sub Ricerca()
        If ControllaImpostazioni() = False Then Exit Sub
        Dim cRs As String
        ' TryCast gives Nothing for a ManagerCls that is not a DBClass, and that case falls back
        ' to the generic search form.
        Dim cDBWindow As DBClass = TryCast(_ManagerCls, DBClass)
        If cDBWindow IsNot Nothing AndAlso Conv(cDBWindow.Windowricerca_Nome, VariantType.String, "") <> "" Then
            cRs = StartFormFromAssembly(cDBWindow.WindowGestione_DLL, cDBWindow.Windowricerca_Nome, GBL_W_PARAMETRI)
        Else
            cRs = LoadSearchForm(_TableName, _FieldCod, _FieldDesc, TxtCod.Text, TxtDesc.Text, LabelDesc.Text, cExternalWhere, GetWindow(Me), _SearchForm)
        End If
        ' An empty result leaves the code as it was. A non-empty one replaces Txt_Cod, and its
        ' description is then looked up again.
        If Conv(cRs, VariantType.String, "") <> "" Then Txt_Cod.Text = cRs
    End Sub

    ''' <summary>
    ''' Opens the management window of the DBClass given as ManagerCls on the current code, then
    ''' reads the description again.
    ''' </summary>
    Private Sub BtnManager_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If ControllaImpostazioni() = False Then Exit Sub
        Dim cDBWindow As DBClass = TryCast(_ManagerCls, DBClass)
        If cDBWindow Is Nothing OrElse Conv(cDBWindow.WindowGestione_Nome, VariantType.String, "") = "" Then
            Messaggio("Operazione non consentita", "", True, False, False)
            Exit Sub
        End If
        ' The return value is ignored. LeggiDescrizione then reloads the description in case the
        ' record was changed.
        StartFormFromAssembly(cDBWindow.WindowGestione_DLL, cDBWindow.WindowGestione_Nome, TxtCod.Text)
        LeggiDescrizione()
    End Sub

    ''' <summary>
    ''' Builds a query on the description column. When moving forward with current description "B",
    ''' the query is WHERE desc &gt; 'B' ORDER BY desc, so the nearest larger description comes
    ''' first. Moving back uses &lt; with DESC, so the nearest smaller description comes first. The
    ''' code field of the result becomes the new code.
    ''' </summary>
    Private Sub Scorri(ByVal bAvanti As Boolean)
        Dim cOperator As String, cOrdine As String
        If bAvanti = True Then
            cOperator = " > "
            cOrdine = ""
        Else
            cOperator = " < "
            cOrdine = " DESC"
        End If
        Dim cRs As String, Sql As String = ""
        Sql &= "WHERE " & _FieldDesc & cOperator & CSQL(Txt_Desc.Text, ConvSQL.Stringa, False)
        ' The external condition is joined with AND after the comparison, so scrolling stays
        ' within the same filter the search form uses.
        If cExternalWhere <> "" Then
            Sql &= " AND " & cExternalWhere
        End If

        Sql &= " ORDER BY " & _FieldDesc & cOrdine

        cRs = Conv(LeggiTabella(_TableName, Sql, _FieldCod, Nothing, _CN), VariantType.String, "")
        ' When nothing is returned, for example past the first or last description, the code stays
        ' as it was.
        If cRs <> "" Then

            ' When the returned code equals the current one, assigning it would not change the
            ' text, so the lookup is called directly to refresh it.
            If Txt_Cod.Text = cRs Then
                TxtCod_TextChanged(Me, Nothing)
            Else
                Txt_Cod.Text = cRs
            End If
        End If
    End Sub

    '--------------------------
    'Proprietà esternalizzate
    '--------------------------
    Public Property TxtCod As TextBox
        Set(value As TextBox)
            ' TxtCod and Txt_Cod are the same box, and both names are used in this class. Because
            ' Txt_Cod has a Handles clause, setting a new box here also moves the KeyUp handling
            ' to the new box.
            Me.Txt_Cod = value
        End Set
        Get
            Return Me.Txt_Cod
        End Get
    End Property
    Public Property TxtDesc As TextBox
        Set(value As TextBox)
            Me.Txt_Desc = value
        End Set
        Get
            Return Me.Txt_Desc
        End Get
    End Property
    Public Property LabelDesc As TextBlock
        Set(value As TextBlock)
            Me.Label_Desc = value
        End Set
        Get
            Return Me.Label_Desc
        End Get
    End Property
    ''' <summary>
    ''' Every key released in the code box is forwarded unchanged to PressKeyOnCod.
    ''' </summary>
    Private Sub Txt_Cod_KeyUp(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Txt_Cod.KeyUp
        RaiseEvent PressKeyOnCod(e)
    End Sub
End Class
