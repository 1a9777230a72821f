' Copies one value into a user interface control of any of several kinds: Windows Forms, WPF,
' ASP.NET Web Forms and the program's own user controls. The routine first works out an optional
' tooltip from a field key. It then dispatches on the control's full runtime type name and sets
' whatever that kind of control shows, such as text, a check state, an index, a date, list
' contents or a list selection. Members are reached through late binding on Object, so a missing
' member or an impossible conversion only fails at run time, where the outer handler reports it
' through Errore.
Imports ClsB_Base
Partial Public Module [Global]

    ''' <summary>
    ''' Control is typed as Object so that its members are resolved at run time. MaxLength is
    ''' applied only when above zero, and it doubles as a prefix length when matching list items.
    ''' Param picks a property on the code/description user control, or with "UC" replaces the
    ''' control reference itself. KeyToolTip_FIELDNAME is the key for the tooltip text.
    ''' </summary>
    Private Sub BindControl_CopyVarToControl(ByRef Variable As Object, ByRef [Control] As Object, Optional ByVal MaxLength As Integer = 0, Optional Param As String = "", Optional KeyToolTip_FIELDNAME As String = "")
        Dim v As Object
        Dim Tooltip As String = ""
        v = Variable

        Try
            ' Tooltip stays empty unless tooltips are switched on and a key is given. A key found
            ' in GBL_MSG_TOOLTIP_NOMECAMPO uses the stored text, and any other key goes through
            ' Traduci. Later branches set ToolTip only when this text is non-empty, so an existing
            ' tooltip is otherwise kept.
            If GetGBL_MSG_TOOLTIP_SHOW() Then
                If KeyToolTip_FIELDNAME <> "" Then
                    If GBL_MSG_TOOLTIP_NOMECAMPO.Contains(KeyToolTip_FIELDNAME) Then
                        Tooltip = GBL_MSG_TOOLTIP_NOMECAMPO(KeyToolTip_FIELDNAME)
                    Else
                        Tooltip = Traduci(KeyToolTip_FIELDNAME, GlobalLanguage.Unknown, True, True, True)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure during the tooltip lookup is swallowed and leaves Tooltip empty, so the
            ' value is still copied into the control.
            Dim v2 = "NON DEVE PASSARE DA QUI"
        End Try

        Try
            ' Matching is on the exact full type name, so a subclass of a listed control does not
            ' reach its branch; it falls to Case Else and gets its Text written.
            Select Case [Control].GetType.ToString
                Case "System.Windows.Forms.TextBox"
                    With CType([Control], System.Windows.Forms.TextBox)
                        ' Inside these With blocks, members written as [Control].X are still
                        ' resolved late; only the .X forms use the cast type.
                        If MaxLength > 0 Then [Control].MaxLength = MaxLength

                        [Control].Text = Conv(v, VariantType.String, "")

                        ' Integer and floating-point values are right-aligned, and any other type
                        ' leaves the alignment as it was rather than resetting it. If v is
                        ' Nothing, GetType throws here after Text was already set, and the outer
                        ' handler reports it.
                        Select Case v.GetType.ToString
                            Case CONVSQL_INTEGER, CONVSQL_LONG, CONVSQL_INT16, CONVSQL_INT32, CONVSQL_INT64
                                [Control].TextAlign = System.Windows.Forms.HorizontalAlignment.Right
                            Case CONVSQL_DOUBLE, CONVSQL_SINGLE
                                [Control].TextAlign = System.Windows.Forms.HorizontalAlignment.Right
                            Case Else
                        End Select

                    End With
                Case "System.Windows.Forms.CheckBox"
                    ' The string form of v is converted to Boolean at run time, so "True", "False"
                    ' or a numeric string work, and anything else fails into the outer handler.
                    [Control].Checked = Conv(v, VariantType.String, "")
                Case "System.Windows.Controls.CheckBox"
                    [Control].IsChecked = Conv(v, VariantType.String, "")
                    If Tooltip <> "" Then [Control].ToolTip = Tooltip
                Case "System.Windows.Forms.ComboBox"
                    With CType([Control], System.Windows.Forms.ComboBox)
                        Dim TextTrovato As String = Conv(v, VariantType.String, "")
                        ' Setting Text first handles a value that is already one of the shown
                        ' strings; the comparison below tells whether the assignment took.
                        [Control].Text = TextTrovato
                        Dim i As Integer
                        ' Setting Text did not take, so items are scanned instead. Each item is
                        ' upper-cased and cut to the length of TextTrovato, and compared with the
                        ' upper-cased TextTrovato. There is no Exit For, so the last matching item wins: "AB"
                        ' against "abc" and "ABD" picks "ABD".
                        If Conv([Control].Text, VariantType.String, "") <> Conv(TextTrovato, VariantType.String, "") Then
                            For i = 1 To .Items.Count
                                If Mid(UCase(Conv(.Items(i - 1), VariantType.String, "")), 1, Len(TextTrovato)) = UCase(TextTrovato) Then
                                    [Control].Text = .Items(i - 1)
                                End If
                            Next
                        Else
                            Try
                                Dim Start As Integer = 0
                                ' Reached when Text took. Here the items are read through Value
                                ' and Text members, so the shown text becomes the Text of the item
                                ' whose Value equals the value. Index 0 is skipped when the first
                                ' item's type name equals CONVSQL_CHAR. An empty list, or items
                                ' with no Value member, raise an error that is caught, leaving
                                ' Text as it was just set.
                                If .Items(0).GetType.ToString = CONVSQL_CHAR Then Start = 1
                                For i = Start To .Items.Count - 1
                                    If Conv(.Items(i).Value, VariantType.String, "") = TextTrovato Then
                                        [Control].Text = .Items(i).Text
                                    End If
                                Next
                            Catch ex As Exception
                            End Try
                        End If
                    End With
                Case "System.Windows.Forms.DateTimePicker"
                    [Control].value = Conv(v, VariantType.Date, "")
                Case "System.Windows.Controls.ComboBox"
                    With CType([Control], System.Windows.Controls.ComboBox)
                        Dim TextTrovato As String = Conv(v, VariantType.String, "")
                        [Control].Text = TextTrovato
                        Dim i As Integer
                        If Conv([Control].Text, VariantType.String, "") <> Conv(TextTrovato, VariantType.String, "") Then
                            For i = 1 To .Items.Count
                                If Mid(UCase(Conv(.Items(i - 1), VariantType.String, "")), 1, Len(TextTrovato)) = UCase(TextTrovato) Then
                                    [Control].Text = .Items(i - 1)
                                End If
                            Next
                        Else
                            Try
                                ' An empty value skips the scan and leaves the text exactly as set
                                ' above.
                                If TextTrovato <> "" Then
                                    Dim Start As Integer = 0
                                    If .Items(0).GetType.ToString = CONVSQL_CHAR Then Start = 1
                                    Dim Trovato As Boolean = False

                                    For i = Start To .Items.Count - 1
                                        ' With MaxLength 0 an item's Value must equal the value
                                        ' exactly. The first match sets the item's Text and stops
                                        ' the loop.
                                        If MaxLength = 0 Then
                                            If Conv(.Items(i).value, VariantType.String, "") = Conv(TextTrovato, VariantType.String, "") Then
                                                [Control].Text = .Items(i).text
                                                Trovato = True
                                                Exit For
                                            Else
                                                ' A new item is added only on the last index with
                                                ' nothing matched, with its value and text both
                                                ' equal to the value, so that the value still shows.
                                                ' Example: item values "A" and "B" with value "C"
                                                ' add an item "C" and show it. If the loop has no
                                                ' index to run, because the only item is the skipped
                                                ' first one, nothing is added.
                                                If i = .Items.Count - 1 And Not Trovato Then
                                                    Dim Desc_ As String = TextTrovato
                                                    Dim ItemToAdd = New System.Web.UI.WebControls.ListItem(Desc_, TextTrovato)
                                                    ItemToAdd.Value = TextTrovato
                                                    ItemToAdd.Text = Desc_
                                                    [Control].Items.Add(ItemToAdd)
                                                    [Control].Text = ""
                                                    [Control].Text = Desc_
                                                End If

                                            End If
                                        Else
                                            ' With MaxLength above zero only the first MaxLength
                                            ' characters are compared, and the handling depends on
                                            ' the item's runtime type.
                                            Select Case .Items(i).GetType.ToString
                                                Case "System.Web.UI.WebControls.ListItem"
                                                    Try
                                                        ' Example: with MaxLength 3, the value "ABC99"
                                                        ' matches an item whose value is "ABC01", and that
                                                        ' item's text is shown.
                                                        If (Mid(Conv(.Items(i).value, VariantType.String, ""), 1, MaxLength) = Mid(Conv(TextTrovato, VariantType.String, ""), 1, MaxLength)) Then
                                                            [Control].Text = .Items(i).text
                                                            Trovato = True
                                                            Exit For
                                                        Else
                                                            If i = .Items.Count - 1 And Not Trovato Then
                                                                ' Unlike the exact-match case, the added item's text
                                                                ' starts with an asterisk, so a value that matched
                                                                ' no item by prefix is shown marked.
                                                                Dim Desc_ As String = "*" & TextTrovato
                                                                Dim ItemToAdd = New System.Web.UI.WebControls.ListItem(Desc_, TextTrovato)
                                                                ItemToAdd.Value = TextTrovato
                                                                ItemToAdd.Text = Desc_
                                                                [Control].Items.Add(ItemToAdd)
                                                                [Control].Text = Desc_
                                                            End If
                                                        End If
                                                    Catch ex As Exception
                                                        ' A failure while comparing one ListItem is
                                                        ' swallowed, and the loop goes on to the next item.
                                                        Dim v2 As String = ""
                                                    End Try
                                                Case Else
                                                    ' Items that are not ListItem are compared as plain
                                                    ' strings. There is no Exit For and nothing is ever
                                                    ' added here, so the last prefix match wins and no
                                                    ' match leaves the text unchanged.
                                                    If (Mid(Conv(.Items(i), VariantType.String, ""), 1, MaxLength) = Mid(Conv(TextTrovato, VariantType.String, ""), 1, MaxLength)) Then
                                                        [Control].Text = .Items(i)
                                                    End If
                                            End Select
                                        End If
                                    Next

                                End If

                            Catch ex As Exception
                                Dim v2 As String = ""
                            End Try
                        End If


                        ' The tooltip is set after the matching, so it applies whether or not an
                        ' item was found or added.
                        If Tooltip <> "" Then CType([Control], System.Windows.Controls.ComboBox).ToolTip = Tooltip

                    End With
                Case "ClsB_BaseUC.UCWPF_Date"
                    [Control].DateValue = Conv(v, VariantType.Date, "")
                    If Tooltip <> "" Then [Control].ToolTip = Tooltip
                Case "ClsB_BaseUC_Gruppi.UCWPF_DateTime", "ClsB_BaseUC.UCWPF_Time"
                    [Control].DateTimeValue = Conv(v, VariantType.Date, "")
                    If Tooltip <> "" Then [Control].ToolTip = Tooltip
                Case "FennoLioForm.LinkTable", "ClsB_BaseUC.UCWPF_LinkTable"
                    ' Only the inner code text box receives the value and the length limit; the
                    ' tooltip goes on the outer control.
                    [Control].TxtCod.Text = Conv(v, VariantType.String, "")
                    If MaxLength > 0 Then [Control].TxtCod.MaxLength = MaxLength
                    If Tooltip <> "" Then [Control].ToolTip = Tooltip

                Case "FennoLioForm.SuperRadioButton", "ClsB_BaseUC.UCWPF_RadioButton"
                    ' The value is converted to an integer and used as the selected index, not as
                    ' an item value.
                    [Control].SelectedIndex = Conv(v, VariantType.Integer, "")
                    If Tooltip <> "" Then [Control].ToolTip = Tooltip
                Case "FennoLioForm.SuperListBox"
                    Try
                        [Control].ListBoxSelez.Items.Clear()
                        ' v must be a Visual Basic Collection, which is 1-based, hence 1 To Count.
                        ' Any other value makes the cast throw after the list was cleared. That
                        ' error is swallowed, leaving the list empty and the two text fields below
                        ' untouched.
                        For i As Integer = 1 To CType(v, Collection).Count
                            [Control].ListBoxSelez.Items.Add(CType(v, Collection).Item(i))
                        Next
                        ' Once the list is loaded, the inner LinkTable1 code box and TextBox1 are
                        ' both emptied.
                        [Control].LinkTable1.TxtCod.Text = ""
                        [Control].TextBox1.Text = ""
                    Catch ex As Exception

                    End Try
                Case "System.Windows.Controls.ListBox"
                    Try
                        [Control].Items.Clear()
                        ' Same rule as the list above: v must be a 1-based Collection, and a
                        ' failed cast leaves the list cleared and the error swallowed.
                        For i As Integer = 1 To CType(v, Collection).Count
                            [Control].Items.Add(CType(v, Collection).Item(i))
                        Next
                    Catch ex As Exception

                    End Try
                Case "FennoLioForm.SuperText", "ClsB_BaseUC.UCWPF_SuperText"
                    [Control].TextBase = Conv(v, VariantType.String, "")
                    If Tooltip <> "" Then [Control].ToolTip = Tooltip
                Case "System.Windows.Controls.TextBox"
                    With CType([Control], System.Windows.Controls.TextBox)
                        If MaxLength > 0 Then [Control].MaxLength = MaxLength

                        [Control].Text = Conv(v, VariantType.String, "")

                        Try
                            ' Alignment here has its own Try, so a Nothing value only skips the
                            ' alignment, and the tooltip below is still set.
                            Select Case v.GetType.ToString
                                Case CONVSQL_INTEGER, CONVSQL_LONG, CONVSQL_INT16, CONVSQL_INT32, CONVSQL_INT64
                                    [Control].HorizontalContentAlignment = System.Windows.HorizontalAlignment.Right
                                Case CONVSQL_DOUBLE, CONVSQL_SINGLE
                                    [Control].HorizontalContentAlignment = System.Windows.HorizontalAlignment.Right
                                Case Else
                            End Select
                        Catch ex As Exception

                        End Try

                        If Tooltip <> "" Then CType([Control], System.Windows.Controls.TextBox).ToolTip = Tooltip

                    End With
                Case "System.Windows.Controls.PasswordBox"
                    With CType([Control], System.Windows.Controls.PasswordBox)
                        If MaxLength > 0 Then [Control].MaxLength = MaxLength

                        [Control].Password = Conv(v, VariantType.String, "")

                        ' Unlike the WPF TextBox branch, this one has no inner Try, so a Nothing
                        ' value ends in the outer handler before the tooltip is set.
                        Select Case v.GetType.ToString
                            Case CONVSQL_INTEGER, CONVSQL_LONG, CONVSQL_INT16, CONVSQL_INT32, CONVSQL_INT64
                                [Control].HorizontalContentAlignment = System.Windows.HorizontalAlignment.Right
                            Case CONVSQL_DOUBLE, CONVSQL_SINGLE
                                [Control].HorizontalContentAlignment = System.Windows.HorizontalAlignment.Right
                            Case Else
                        End Select

                        If Tooltip <> "" Then [Control].ToolTip = Tooltip

                    End With

                ' CONTROL WEBFORM
                Case "System.Web.UI.WebControls.TextBox"
                    With CType([Control], System.Web.UI.WebControls.TextBox)
                        If MaxLength > 0 Then .MaxLength = MaxLength
                        .Text = Conv(v, VariantType.String, "")
                        If Tooltip <> "" Then .ToolTip = Tooltip
                    End With
                Case "System.Web.UI.WebControls.DropDownList", "System.Web.UI.WebControls.ListBox"
                    ' Each item is selected or deselected in one pass. An item is selected on
                    ' exact string equality, or, with MaxLength above zero, on equality of the
                    ' first MaxLength characters. Example: MaxLength 2 and value "AB9" select
                    ' "AB1" and "AB2" and deselect "CD", so more than one item can end up
                    ' selected.
                    For Each item As System.Web.UI.WebControls.ListItem In [Control].Items
                        If Conv(item.Value, VariantType.String, "") = Conv(v, VariantType.String, "") Then
                            item.Selected = True
                        Else
                            If MaxLength > 0 AndAlso Mid(Conv(item.Value, VariantType.String, ""), 1, MaxLength) = Mid(Conv(v, VariantType.String, ""), 1, MaxLength) Then
                                item.Selected = True
                            Else : item.Selected = False
                            End If
                        End If
                    Next
                    If Tooltip <> "" Then
                        [Control].ToolTip = Tooltip
                    End If
                Case "System.Web.UI.WebControls.RadioButtonList"
                    With CType([Control], System.Web.UI.WebControls.RadioButtonList)
                        ' The value is taken as an index rather than an item value, and no tooltip
                        ' is set for this control.
                        .SelectedIndex = Conv(v, VariantType.Integer, "")
                    End With
                Case "System.Web.UI.WebControls.CheckBox"
                    With CType([Control], System.Web.UI.WebControls.CheckBox)
                        [Control].Checked = Conv(v, VariantType.String, "")
                        If Tooltip <> "" Then [Control].ToolTip = Tooltip
                    End With
                Case "System.Web.UI.WebControls.Calendar"
                    With CType([Control], System.Web.UI.WebControls.Calendar)
                        .SelectedDate = Conv(v, VariantType.Date, "")
                        ' VisibleDate is set as well, so the calendar shows the month that holds
                        ' the selected date.
                        .VisibleDate = Conv(v, VariantType.Date, "")
                    End With

                ' CONTROL USERCONTROL
                Case "ASP.DataOra_ascx"
                    ' These type names are the classes ASP.NET generates for .ascx user controls.
                    [Control].dataora = Conv(v, VariantType.Date, "")
                Case "ASP.CodDescr_ascx"
                    ' Param "D" writes the description; any other Param, including the empty
                    ' default, writes the code.
                    Select Case Param
                        Case "D"
                            [Control].Descrizione = Conv(v, VariantType.String, "")
                        Case Else
                            [Control].Codice = Conv(v, VariantType.String, "")
                    End Select
                Case "ASP.Quantita_ascx"
                    ' The quantity, price, image and language controls receive v unconverted, so
                    ' any conversion is left to their own property or method.
                    [Control].Quantita = v
                Case "ASP.Prezzo_ascx"
                    [Control].Prezzo = v
                Case "ASP.Immagine_ascx"
                    [Control].ImageURL = v
                Case "ASP.SelezioneLingua_ascx"
                    [Control].SetLanguage(v)
                Case Else
                    ' With Param "UC", the caller's control reference, passed ByRef, is replaced
                    ' by v itself and no property is set. Otherwise v goes to a Text member
                    ' resolved at run time, and a control without one fails into the handler
                    ' below.
                    If Param = "UC" Then
                        [Control] = v
                    Else
                        ' STANDARD CONTROL
                        [Control].Text = v
                    End If
            End Select

        Catch ex As Exception
            Dim e As New Errore
            ' Any failure in the dispatch is reported as a NoCast error naming the value and the
            ' control type. The Catch does not rethrow, so the caller continues with the control
            ' partly or wholly unchanged.
            e.UnExpectedError(ErrInt.NoCast, "Non è stato possibile copiare '" + Conv(v, VariantType.String, "") + "' in un controllo " + [Control].GetType.ToString, ex, True, False)
        End Try

    End Sub

End Module
