' Helpers that fill, read and style list, button and label controls for both Windows desktop and
' ASP.NET web pages. Most parameters are typed as Object, so members are resolved by late binding
' at run time. Setting a combo value branches on the control's runtime type name, while reading
' one branches on IsWebProject. Month and country lists are built from translated or fixed labels,
' and the country list falls back to a built-in set when the table load leaves it empty. The web
' setters pass their texts through Traduci, and the link button setter also attaches a client-side
' confirm script.
Imports System.Drawing
Imports System.Drawing.Color


Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls


Imports System.Text
Imports System.Drawing.Drawing2D

Imports System.Windows.Media



Partial Public Module Form


   

    '*** SET COMBOBOX VALUE IN BASE TO ITS TEXT
    Public Sub SetComboBox_Value(ByVal CB As Object, ByVal Value As String)
        ' The dispatch compares the full runtime type name exactly, so a control of any other
        ' type, including a class derived from one of these, matches no Case and the call changes
        ' nothing.
        Dim CB_Tipo As String = CB.GetType.ToString

        Select Case CB_Tipo
            Case "System.Windows.Forms.ComboBox"
                CB.Text = Conv(Value, VariantType.String)

            Case "System.Web.UI.WebControls.DropDownList", "System.Web.UI.WebControls.ListBox"
                ' Every item's Selected flag is rewritten, so all items whose value equals Value
                ' end up selected and all others are cleared; with duplicate values a list can
                ' hold several selected items.
                For Each vis As ListItem In CB.Items
                    If Conv(vis.Value, VariantType.String) = Conv(Value, VariantType.String) Then
                        vis.Selected = True
                    Else
                        vis.Selected = False
                    End If
                Next

            Case "System.Windows.Controls.ComboBox"
                Dim tmpCB As Windows.Controls.ComboBox = CB

                ' The requested value's length drives the prefix matching further down; a length
                ' of zero means only an exact match is accepted.
                Dim Len_Combobutton As Integer = Value.Length

                Dim ORI = Value
                CB.Text = ORI
                ' When the assigned text does not read back unchanged, a case-insensitive prefix
                ' search runs. The loop never stops early, so the last match wins: value "it" with
                ' items "Italy" and "Ithaca" leaves "Ithaca".
                If Conv(CB.Text, VariantType.String) <> Conv(ORI, VariantType.String) Then
                    For i = 1 To tmpCB.Items.Count
                        If Microsoft.VisualBasic.Mid(UCase(Conv(tmpCB.Items(i - 1), VariantType.String)), 1, Microsoft.VisualBasic.Len(ORI)) = UCase(ORI) Then
                            CB.Text = tmpCB.Items(i - 1)
                        End If
                    Next
                Else
                    ' An empty list makes Items(0) throw, and a late-bound value or text read on
                    ' an item without that member also throws. Either case ends the scan here, and
                    ' the text already assigned stays.
                    Try
                        Dim nCampo As Integer = 0
                        ' When the first item is a String, the scan starts at index 1 and never
                        ' tests index 0.
                        If tmpCB.Items(0).GetType.ToString = "System.String" Then
                            nCampo = 1
                        End If

                        For iLoop = nCampo To tmpCB.Items.Count - 1
                            If Len_Combobutton = 0 Then
                                If Conv(tmpCB.Items(iLoop), VariantType.String) = ORI Then
                                    CB.Text = tmpCB.Items(iLoop)
                                End If
                            Else
                                ' Prefix test on the item's string form, using the requested
                                ' length: value "IT" matches an item that converts to "ITALY".
                                If Microsoft.VisualBasic.Mid(Conv(tmpCB.Items(iLoop), VariantType.String), 1, Len_Combobutton) = Microsoft.VisualBasic.Mid(Conv(ORI, VariantType.String), 1, Len_Combobutton) Then
                                    CB.Text = tmpCB.Items(iLoop)
                                End If

                                If Microsoft.VisualBasic.Mid(Conv(tmpCB.Items(iLoop).value, VariantType.String), 1, Len_Combobutton) = Microsoft.VisualBasic.Mid(Conv(ORI, VariantType.String), 1, Len_Combobutton) Then
                                    Dim Len_CodTrovato As Integer = Microsoft.VisualBasic.Len(Conv(tmpCB.Items(iLoop).value, VariantType.String))
                                    ' The item's text is taken only when its code has exactly the
                                    ' requested length. Value "1" is accepted for code "1" but not
                                    ' for code "10", whose length 2 differs from 1.
                                    If Len_CodTrovato = Len_Combobutton Then
                                        CB.Text = tmpCB.Items(iLoop).text
                                    End If
                                End If
                            End If
                        Next
                    Catch ex As Exception

                    End Try
                End If

        End Select


    End Sub

    ''' <summary>
    ''' Returns an empty string when nothing is selected or anything throws, because every failure
    ''' is swallowed.
    ''' </summary>
    Public Function GetComboBox_Value(ByVal CB As Object, Optional ByVal GetValue As Boolean = True) As String
        Dim ret As String = ""
        Try

            If IsWebProject() Then
                ' The loop does not exit on a match, so with several selected items the last one's
                ' Value or Text is returned.
                For Each vis As ListItem In CB.Items
                    If vis.Selected Then
                        If GetValue Then
                            ret = Conv(vis.Value, VariantType.String)
                        Else
                            ret = Conv(vis.Text, VariantType.String)
                        End If
                    End If
                Next
            Else
                Dim risolto As Boolean = True

                Try
                    ' The desktop branch first takes the control's typed text. If no item is
                    ' selected, SelectedItem is Nothing, the next block throws, and this text is
                    ' what gets returned.
                    ret = Conv(CB.TEXT, VariantType.String)
                Catch ex As Exception

                End Try

                Try
                    If GetValue Then
                        ' String items are returned as they are; any other item must expose a
                        ' late-bound Value member.
                        If CB.SelectedItem.GetType.ToString = "System.String" Then
                            ret = Conv(CB.SelectedItem, VariantType.String)
                        Else
                            ret = Conv(CB.SelectedItem.Value, VariantType.String)
                        End If
                    Else
                        ret = Conv(CB.SelectedItem.Text, VariantType.String)
                    End If

                Catch ex As Exception

                End Try
            End If

        Catch ex As Exception

        End Try

        Return ret
    End Function

    Public Sub SetComboBox_Mesi(ByVal CB As Object)
        ' Thirteen slots are allocated and slot 0 stays unused, so each index equals its month
        ' number.
        Dim AppMesi(12) As String

        '*** METTE LE LABEL NELLA LINGUA DELL'UTENTE
        AppMesi(1) = Traduci("Gennaio")
        AppMesi(2) = Traduci("Febbraio")
        AppMesi(3) = Traduci("Marzo")
        AppMesi(4) = Traduci("Aprile")
        AppMesi(5) = Traduci("Maggio")
        AppMesi(6) = Traduci("Giugno")
        AppMesi(7) = Traduci("Luglio")
        AppMesi(8) = Traduci("Agosto")
        AppMesi(9) = Traduci("Settembre")
        AppMesi(10) = Traduci("Ottobre")
        AppMesi(11) = Traduci("Novembre")
        AppMesi(12) = Traduci("Dicembre")

        '*** POPULATE
        CB.Items.Clear()

        Try
            ' Web items carry the month number as Value and the translated name as Text, for
            ' example Value "3" with Traduci("Marzo"). Desktop items hold only the name, so there
            ' the month number is the item index plus one.
            For x = 1 To 12
                If IsWebProject() Then
                    Dim Elemento As New ListItem
                    Elemento.Value = CStr(x)
                    Elemento.Text = AppMesi(x)
                    CB.Items.Add(Elemento)
                Else
                    CB.Items.Add(AppMesi(x))
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    '' *******************************************************************************************************************************************
    '' PARTE NAZIONI
    '' *******************************************************************************************************************************************
    Public Sub SetComboBox_Nazione(ByVal CB As Object)
        ' Whatever the table load produces, an empty list afterwards triggers the fixed default
        ' list.
        SetComboBox_Table(CB,
                       "TA_NAZIONI", "TA_DESCRI",
                       "", False, False, Nothing, 0, Nothing, "", "",
                       Nothing, True)

        '*** CONTROLLO CORREZIONE
        If CB.Items.count = 0 Then
            SetComboBox_Nazione_Default(CB)
        End If
    End Sub
    Public Sub SetComboBox_Nazione_BIS(ByVal CB As Object)
        ' Differs from SetComboBox_Nazione only in passing "WHERE 0=0" in that argument position.
        SetComboBox_Table(CB,
                       "TA_NAZIONI", "TA_DESCRI",
                       "", False, False, Nothing, 0, Nothing, "", "WHERE 0=0",
                       Nothing, True)

        '*** CONTROLLO CORREZIONE
        If CB.Items.count = 0 Then
            SetComboBox_Nazione_Default(CB)
        End If
    End Sub
    Private Sub SetComboBox_Nazione_Default(ByVal CB As Object)
        Try
            Dim COMBO_NAZIONI As New Collection

            COMBO_NAZIONI.Clear()

            SetComboBox_Nazione_Add(COMBO_NAZIONI, "Austria")
            SetComboBox_Nazione_Add(COMBO_NAZIONI, "Belgium")
            SetComboBox_Nazione_Add(COMBO_NAZIONI, "China")
            SetComboBox_Nazione_Add(COMBO_NAZIONI, "Danmark")
            SetComboBox_Nazione_Add(COMBO_NAZIONI, "France")
            SetComboBox_Nazione_Add(COMBO_NAZIONI, "Germany")
            SetComboBox_Nazione_Add(COMBO_NAZIONI, "Japan")
            SetComboBox_Nazione_Add(COMBO_NAZIONI, "England")
            SetComboBox_Nazione_Add(COMBO_NAZIONI, "India")
            SetComboBox_Nazione_Add(COMBO_NAZIONI, "Ireland")
            SetComboBox_Nazione_Add(COMBO_NAZIONI, "Italy")
            SetComboBox_Nazione_Add(COMBO_NAZIONI, "Luxemburg")
            SetComboBox_Nazione_Add(COMBO_NAZIONI, "Holland")
            SetComboBox_Nazione_Add(COMBO_NAZIONI, "Poland")
            SetComboBox_Nazione_Add(COMBO_NAZIONI, "Portugal")
            SetComboBox_Nazione_Add(COMBO_NAZIONI, "Russia")
            SetComboBox_Nazione_Add(COMBO_NAZIONI, "Scotland")
            SetComboBox_Nazione_Add(COMBO_NAZIONI, "Spain")
            SetComboBox_Nazione_Add(COMBO_NAZIONI, "Switzerland")
            SetComboBox_Nazione_Add(COMBO_NAZIONI, "USA")
            SetComboBox_Nazione_Add(COMBO_NAZIONI, "Wales")


            ' The prepared collection is passed in place of a table and field name, which are left
            ' empty here.
            SetComboBox_Table(CB, "", "", "", False, False, Nothing, 0, Nothing, "", "", COMBO_NAZIONI, True)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub SetComboBox_Nazione_Add(ByVal COMBO_NAZIONI As Microsoft.VisualBasic.Collection, ByVal Nazione As String)
        ' Value and text are both the country name, so reading the value back returns the name
        ' itself.
        Dim vis As New ListItem(Nazione, Nazione)
        vis.Value = Nazione
        vis.Text = Nazione
        COMBO_NAZIONI.Add(vis)
    End Sub

    Public Sub SetWinButton(ByVal CT As System.Windows.Forms.Button, Optional ByVal Text As String = "", Optional ByVal ToolTip As String = "")
        ' Colours are applied only when the global flag is set. The current text, whether new or
        ' existing, is always passed through Traduci.
        If APPLICATION_LOAD_CONTROLS_COLOR Then
            CT.BackColor = GBL_COLOR_BUTTONB
            CT.ForeColor = GBL_COLOR_BUTTONF
        End If

        If Text <> "" Then CT.Text = Text
        CT.Text = Traduci(CT.Text)

        If ToolTip <> "" Then
        End If
    End Sub
    '*** RIGHE X PAGINA
    Public Sub SetComboBox_RigheXPagina(ByVal CB As Object)
        CB.Items.Clear()


        ' A blank first entry allows no choice; SelectedIndex 3 selects "20" (indices: blank 0,
        ' "5" 1, "10" 2, "20" 3).
        CB.Items.Add("")
        CB.Items.Add("5")
        CB.Items.Add("10")
        CB.Items.Add("20")
        CB.Items.Add("50")
        CB.Items.Add("100")
        CB.Items.Add("200")

        CB.SelectedIndex = 3
    End Sub


    Public Sub SetWebHyperlink(ByVal CT As System.Web.UI.WebControls.HyperLink, ByVal Text As String, ByVal NavigateURL As String, Optional ByVal typeHL As Integer = 0, Optional ByVal ToolTip As String = "", Optional ByVal VISIBLE As Boolean = True)
        '*** WEB
        CT.Text = Traduci(Text)

        CT.NavigateUrl = NavigateURL

        If ToolTip <> "" Then CT.ToolTip = ToolTip
        ' Any existing tooltip is translated even when no new one is passed.
        CT.ToolTip = Traduci(CT.ToolTip)

        CT.Visible = VISIBLE

        CT.TabIndex = 1

    End Sub

    Public Sub SetWebLinkButton(ByVal CT As System.Web.UI.WebControls.LinkButton, ByVal Text As String, Optional ByVal ToolTip As String = "", Optional ByVal MsgRichConf As String = "")
        '*** WEB
        CT.Text = Traduci(Text)

        If ToolTip <> "" Then CT.ToolTip = ToolTip
        CT.ToolTip = Traduci(CT.ToolTip)

        CT.TabIndex = 1

        ' When no message is given, a button whose ID is "BTNDEL" in any letter case gets a
        ' default delete confirmation.
        If MsgRichConf = "" And Conv(CT.ID, VariantType.String).ToUpper = "BTNDEL" Then MsgRichConf = Traduci("Si vuole eliminare la registrazione ?")
        ' The message is embedded between single quotes in JavaScript, so it is encoded after
        ' translation.
        MsgRichConf = HTML_MyEncode_ForJavaScript(Traduci(MsgRichConf))

        If MsgRichConf <> "" Then

            ' Without a validation group, a plain confirm decides the postback. With one,
            ' Page_ClientValidate runs first and returns false on failure, so the confirm never
            ' shows; the alert line is emitted as a JavaScript comment.
            If CT.ValidationGroup = "" Then
                CT.Attributes.Add("onclick", "return confirm('" & MsgRichConf & "');")
            Else

                Dim AppoggioButton As System.Text.StringBuilder = New System.Text.StringBuilder()
                AppoggioButton.Append(" if(Page_ClientValidate() == false){" & vbCrLf)
                AppoggioButton.Append("   // alert('" & Traduci("Validazione base non superata") & "');" & vbCrLf)
                AppoggioButton.Append("   return false;" & vbCrLf)
                AppoggioButton.Append(" } " & vbCrLf)
                AppoggioButton.Append(" else { " & vbCrLf)
                AppoggioButton.Append("   return confirm('" & MsgRichConf & "');" & vbCrLf)
                AppoggioButton.Append(" } " & vbCrLf)
                CT.Attributes.Add("onclick", AppoggioButton.ToString())


            End If
        End If

    End Sub
    Public Sub SetWebRadioButtonList(ByVal CT As System.Web.UI.WebControls.RadioButtonList)
        '*** WEB
        CT.TabIndex = 1

    End Sub


    Public Sub FontBoldEnabled(ByVal CT As Object)
        ' Bold is cleared first, so it ends up true only for the cases below.
        CT.Font.Bold = False
        If GBL_FONT_BOLD Then
            Dim Val As String = CT.ForeColor.ToString
            Select Case Val
                ' Matching is by the colour's string form, so only the named White or Yellow
                ' match; an equal colour built from ARGB values prints differently and is not
                ' matched.
                Case System.Drawing.Color.White.ToString, System.Drawing.Color.Yellow.ToString
                    CT.Font.Bold = True
            End Select

            Select Case CT.GetType.ToString
                Case "System.Web.UI.WebControls.Label"
                    CT.Font.Bold = True


            End Select

        End If
    End Sub
    '*** SET proprieta controlli
    Public Sub SetWebDropDownList(ByVal CT As Object)
        ' VB's And evaluates both operands, so CssClass is read even when the colour flag is off.
        ' Styling applies only to controls with no CSS class.
        If APPLICATION_LOAD_CONTROLS_COLOR And CT.CssClass.ToString = "" Then
            CT.Font.Name = GBL_FONTNAME_TEXT
            CT.BackColor = GBL_COLOR_TEXTB
            CT.ForeColor = GBL_COLOR_TEXTF
        End If

        ' Tab order comes from the EditableControl group, unlike the fixed value 1 used by the
        ' other web setters.
        CT.TabIndex = TabIndexGroup_Type.EditableControl
    End Sub

    Public Sub SetWebLabel(ByVal CT As System.Web.UI.WebControls.Label, ByVal Text As String, Optional ByVal typeHL As Integer = 0)
        '*** WEB
        CT.Text = Traduci(Text)
    End Sub

    Public Sub SetWebCheckBox(ByVal CT As System.Web.UI.WebControls.CheckBox, ByVal Text As String, Optional ByVal typeHL As Integer = 0)
        '*** WEB
        CT.Text = Traduci(Text)

        CT.TabIndex = 1
    End Sub

End Module
