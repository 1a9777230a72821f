' Shared WPF helpers for a desktop application, built around SetWindow, which walks a window's
' logical tree once and restyles each recognised control type. The walk passes visible text
' through Traduci, applies the global font, shadow and colour settings, and attaches hover and
' numeric-entry handlers. It reads module state that SetWindow sets just before it: the window
' being walked and the custom-background switch. The other members build menu items with keyboard
' shortcuts, show message and input boxes that switch between the system dialogs and custom
' windows, and build a menu TreeView from a flat list of levelled commands. They also load images
' and icons from files, look up a value in a config XML file and merge PDF files with iTextSharp.
' Many steps swallow exceptions, so a failure leaves a control partly styled or returns Nothing,
' an empty string or False instead of throwing.
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports System.Xml

Public Module GlobalF35

    Public WPF_MENU_WINDOW As System.Windows.Window
    ''' <summary>
    ''' Set by SetWindow only when a caption is given, so it holds the last window shown with a
    ''' caption, not the last window styled.
    ''' </summary>
    Public WPF_MASTER_WINDOW As System.Windows.Window
    ''' <summary>
    ''' Last window passed to SetWindow. The Border branch of Wpf_SetWindow_Recursive reads its
    ''' WindowStyle, so SetWindow sets it before the walk starts.
    ''' </summary>
    Public WPF_PARENTWINDOW As System.Windows.Window

    ''' <summary>
    ''' Looks up one setting in an XML file whose root ArrayOfXMLConfSet holds XMLConfSet elements,
    ''' each with a FieldName and a FieldValue child. It returns the FieldValue text of the first
    ''' set whose FieldName equals FieldName. Returns Nothing when IO.IOExist reports the file
    ''' missing or when no set matches. An empty FileName means APPLICATION_CONFIG.
    ''' </summary>
    Public Function ReadConfigXML_Linq(ByVal FieldName As String, Optional ByVal FileName As String = "") As Object
        If FileName = "" Then FileName = APPLICATION_CONFIG
        If IO.IOExist(FileName) = False Then Return Nothing

        Dim Settings As New XmlReaderSettings()
        ' DTDs are ignored and no resolver is set, so DTD references and external entities in the
        ' file are neither fetched nor expanded. Whitespace-only text is dropped, so indentation
        ' does not appear among the nodes iterated below.
        Settings.DtdProcessing = DtdProcessing.Ignore
        Settings.XmlResolver = Nothing
        Settings.IgnoreWhitespace = True
        Dim docfile As XDocument
        Using Stream As New System.IO.FileStream(FileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Using Reader As XmlReader = XmlReader.Create(Stream, Settings)
                docfile = XDocument.Load(Reader)
            End Using
        End Using
        Dim ROOT As String = docfile.Root.Name.ToString()

        ' docfile.Elements finds the root only when it is named ArrayOfXMLConfSet; with any other
        ' root name nothing matches and the result is Nothing. The match compares the text of the
        ' set's first FieldName child with FieldName using the = operator.
        For Each XMLConfSet As XElement In (From p In docfile.Elements("ArrayOfXMLConfSet").Elements("XMLConfSet") Where p.Elements("FieldName").Value = FieldName Select p)
            For Each iNode As XElement In XMLConfSet.Nodes
                ' The value element's local name is compared after UCase, so FieldValue,
                ' FIELDVALUE and fieldvalue all count. The first such child in document order is
                ' returned as its text.
                If UCase(iNode.Name.LocalName) = "FIELDVALUE" Then
                    Return iNode.Value
                End If
            Next
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Copy of SetWindow's AllowCustomBackground, read by the per-control helpers. When it is
    ''' False, GBL_WINDOW_BACKGROUND_COLOR and GBL_WINDOW_FOREGROUND_COLOR are not applied. It keeps
    ''' its last value, so a helper called on its own uses whatever the previous SetWindow call
    ''' stored, or True before any call.
    ''' </summary>
    Private SetWindow_AllowCustomBackground As Boolean = True
    ''' <summary>
    ''' Background of the first MainBorder that received the BorderBackground resource style on a
    ''' window with a normal border. It is filled once while still Nothing, so later windows never
    ''' overwrite it.
    ''' </summary>
    Public Wpf_SetWindow_Recursive_BorderBackground_FromResource As Brush = Nothing
    ''' <summary>
    ''' Prepares a window for display. It stores the shared state, sets the title and icon, and
    ''' restyles every control already in the logical tree through Wpf_SetWindow_Recursive while the
    ''' window is disabled. It then reads a per-window registry value that can close the window
    ''' again. Controls added to the tree after this call are not styled.
    ''' </summary>
    Public Sub SetWindow(ByVal Window As Windows.Window, Optional ByVal Caption As String = "", Optional ByVal VerifyUser As Boolean = True, Optional ByVal AllowCustomBackground As Boolean = True)
        ' Stored before the walk because the recursive helpers read this field instead of taking a
        ' parameter.
        SetWindow_AllowCustomBackground = AllowCustomBackground

        ' The wait cursor covers the styling walk and is cleared right after it, before the
        ' registry check runs.
        Window.Cursor = Cursors.Wait
        Form.DoEvents()

        WPF_PARENTWINDOW = Window

        ' With a caption, the window also becomes WPF_MASTER_WINDOW and its title is the Traduci
        ' result followed by the window name in parentheses. For example, a window named OrdersWnd
        ' gets a title ending in " (OrdersWnd)". Wpf_MessageBox recognises that suffix and strips
        ' it from dialog headers.
        If Caption <> "" Then
            WPF_MASTER_WINDOW = Window
            Window.Title = Traduci(Caption, GlobalLanguage.Unknown) + " (" + Conv(Window.Name, VariantType.String) + ")"
        End If

        ' Borderless windows keep their own background and get their look from the MainBorder
        ' styling during the walk. Every other window is given a light gray background here.
        If Window.WindowStyle = WindowStyle.None Then
        Else
            Window.Background = Brushes.LightGray
        End If

        ' An icon file that exists but fails to load is ignored. Wpf_SetIcon also returns Nothing
        ' on a decode error, which leaves the window without a custom icon.
        If IO.IOExist(APPLICATION_ICONA) Then
            Try
                Window.Icon = Wpf_SetIcon(APPLICATION_ICONA, False)
            Catch ex As Exception
            End Try
        End If

        ' Disabling the window during the walk blocks user input while controls are restyled and
        ' handlers attached. It is re-enabled unconditionally afterwards, even if it was disabled
        ' before the call.
        Window.IsEnabled = False

        ' NLiv starts at 0 for the window itself and grows by one per tree level; the walk only
        ' passes it down.
        Wpf_SetWindow_Recursive(Window, 0)

        Window.IsEnabled = True

        Window.Cursor = Nothing
        Try
            ' The value name is the window name with every "_WPF" removed. For example,
            ' OrdersWnd_WPF is looked up as OrdersWnd under CurrentUser\software\Wnd\Acc\Error
            ' through Registry_Read.
            Dim wWindowName As String = Window.Name
            wWindowName = wWindowName.Replace("_WPF", "")

            Dim ComeCaricare As String = CType(Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\Wnd\Acc\Error", wWindowName), String)
            ' Only the codes I, N and V block the window: each shows its message, closes the
            ' window and returns. Any other value, a missing value, or an error while reading
            ' leaves the window open.
            Select Case ComeCaricare
                Case "I"
                    Messaggio("Impostazioni non conformi, rivedere la configurazione")
                    Window.Close()
                    Exit Sub

                Case "N"
                    Messaggio("Accesso non autorizzato")
                    Window.Close()
                    Exit Sub

                Case "V"
                    Messaggio("Valori di caricamento non validi")
                    Window.Close()
                    Exit Sub

            End Select
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Restyles Root according to its exact runtime type name, then recurses into each logical
    ''' child. The match uses GetType().ToString(), so a class derived from Button, TextBox and so
    ''' on gets no styling of its own; only its children are visited. An exception anywhere stops
    ''' work on that node and its remaining children, but the caller's loop continues with the next
    ''' sibling. AddHandler runs on every walk, so walking the same tree twice attaches each handler
    ''' twice.
    ''' </summary>
    Public Sub Wpf_SetWindow_Recursive(ByRef Root As Object, ByVal NLiv As Integer)
        Try
            Form.DoEvents()

            Dim wROOTTYPE As String = Root.GetType().ToString()

            Dim AddHandler_Obj As Boolean = True
            Select Case wROOTTYPE

                ' ScrollViewer and Menu get no styling; they only fall through to the child walk
                ' below.
                Case "System.Windows.Controls.ScrollViewer"
                    Dim SV As ScrollViewer = CType(Root, ScrollViewer)

                Case "System.Windows.Controls.Border"
                    Dim BD As Border = CType(Root, Border)

                    ' Border styling depends on the style of the window being walked, taken from
                    ' WPF_PARENTWINDOW rather than from the border's own ancestors. Borders are
                    ' recognised only by their Name.
                    If WPF_PARENTWINDOW.WindowStyle = WindowStyle.None Then
                        Select Case BD.Name
                            Case "MainBorder", "MainBorder_NoShadow"
                                Dim StyleName As String = "BorderBackground_PopupWindows"
                                ' Application.Current.Resources returns Nothing for an unknown
                                ' key, so a missing resource leaves the border's current style in
                                ' place.
                                If (Application.Current.Resources(StyleName) IsNot Nothing) Then
                                    BD.Style = CType(Application.Current.Resources(StyleName), Style)
                                End If

                                ' The custom colour is a local value set after the style, so it
                                ' overrides any Background the style sets. BrushConverter accepts
                                ' colour names and #RRGGBB or #AARRGGBB text. Text it cannot parse
                                ' throws and is ignored, which keeps the style's background.
                                If SetWindow_AllowCustomBackground Then
                                    If GBL_WINDOW_BACKGROUND_COLOR <> "" Then
                                        Try
                                            Dim converter = New BrushConverter()
                                            Dim mybrush = CType(converter.ConvertFromString(GBL_WINDOW_BACKGROUND_COLOR), Brush)
                                            BD.Background = mybrush
                                        Catch ex As Exception
                                        End Try
                                    End If
                                End If

                                ' The effect is cleared first, so MainBorder_NoShadow ends with no
                                ' effect and a second walk does not keep a shadow from the first.
                                Try
                                    BD.Effect = Nothing
                                Catch ex As Exception
                                End Try
                                If BD.Name <> "MainBorder_NoShadow" Then
                                    If GBL_WPF_SHADOW_ENABLED Then
                                        Dim myDropShadowEffect As Effects.DropShadowEffect = New DropShadowEffect()
                                        BD.Effect = myDropShadowEffect
                                    Else
                                        BD.Effect = Nothing
                                    End If
                                End If
                            Case "HeaderBorder", "FooterBorder"
                                Dim StyleName As String = "BorderBackground_PopupWindows_HeaderFooter"
                                If (Application.Current.Resources(StyleName) IsNot Nothing) Then
                                    BD.Style = CType(Application.Current.Resources(StyleName), Style)
                                End If
                        End Select
                    Else
                        Select Case BD.Name
                            Case "MainBorder"
                                Dim StyleName As String = "BorderBackground"
                                If (Application.Current.Resources(StyleName) IsNot Nothing) Then
                                    BD.Style = CType(Application.Current.Resources(StyleName), Style)

                                    ' Read right after the style is applied and before the custom
                                    ' colour below can replace it, so the field records the
                                    ' resource brush itself.
                                    If (Wpf_SetWindow_Recursive_BorderBackground_FromResource Is Nothing) Then
                                        Wpf_SetWindow_Recursive_BorderBackground_FromResource = BD.Background
                                    End If

                                End If

                                If SetWindow_AllowCustomBackground Then
                                    If GBL_WINDOW_BACKGROUND_COLOR <> "" Then
                                        Try
                                            Dim converter = New BrushConverter()
                                            Dim mybrush = CType(converter.ConvertFromString(GBL_WINDOW_BACKGROUND_COLOR), Brush)
                                            BD.Background = mybrush
                                        Catch ex As Exception
                                        End Try
                                    End If
                                End If

                            Case "HeaderBorder", "FooterBorder"
                                Dim StyleName As String = "BorderBackground_PopupWindows_HeaderFooter"
                                If (Application.Current.Resources(StyleName) IsNot Nothing) Then
                                    BD.Style = CType(Application.Current.Resources(StyleName), Style)
                                End If
                        End Select
                    End If

                Case "System.Windows.Controls.Menu"

                Case "System.Windows.Controls.Button"
                    Dim BD As Controls.Button = CType(Root, Controls.Button)
                    WPF_SetWindows_Recursive_Button(BD)

                Case "System.Windows.Controls.Label"
                    Dim LB As Label = CType(Root, Label)
                    WPF_SetWindows_Recursive_Label(LB)

                Case "System.Windows.Controls.TextBox"
                    Dim TB As TextBox = CType(Root, TextBox)
                    WPF_SetWindows_Recursive_TextBox(TB)

                Case "System.Windows.Controls.TextBlock"
                    Dim TB As TextBlock = CType(Root, TextBlock)
                    WPF_SetWindows_Recursive_TextBlock(TB)

                Case "System.Windows.Controls.DatePicker"
                    Dim TB As DatePicker = CType(Root, DatePicker)
                    WPF_SetWindows_Recursive_DatePicker(TB)

                ' Password boxes get hover handlers only when shadows are on. Combo boxes and date
                ' pickers get them in every case.
                Case "System.Windows.Controls.PasswordBox"
                    Dim PsB As PasswordBox = CType(Root, PasswordBox)
                    If GBL_WPF_SHADOW_ENABLED Then
                        Dim myDropShadowEffect As Effects.DropShadowEffect = New DropShadowEffect()
                        PsB.Effect = myDropShadowEffect
                        AddHandler PsB.MouseEnter, AddressOf Wpf_Handler_MouseEnterTextBox
                        AddHandler PsB.MouseLeave, AddressOf Wpf_Handler_MouseLeaveTextBox
                    Else
                        PsB.Effect = Nothing
                    End If
                    PsB.FontFamily = New FontFamily("Arial")
                    PsB.FontSize = 12
                    If GBL_FONT_BOLD Then
                        PsB.FontWeight = FontWeights.Bold
                    Else
                        PsB.FontWeight = FontWeights.Normal
                    End If

                Case "System.Windows.Controls.ListBox"
                    Dim ListBox1 As ListBox = CType(Root, ListBox)
                    If GBL_WPF_SHADOW_ENABLED Then
                        Dim myDropShadowEffect As Effects.DropShadowEffect = New DropShadowEffect()
                        ListBox1.Effect = myDropShadowEffect
                    Else
                        ListBox1.Effect = Nothing
                    End If
                    Try
                        ' ShowOnDisabled lets the tooltip still appear while the control is
                        ' disabled. The same setting is applied to several control types in this
                        ' walk.
                        ListBox1.SetValue(ToolTipService.ShowOnDisabledProperty, True)
                    Catch ex As Exception
                        Dim Err As String = ""
                    End Try

                Case "System.Windows.Controls.CheckBox"
                    Dim Control As CheckBox = CType(Root, Controls.CheckBox)
                    If GBL_WPF_SHADOW_ENABLED Then
                        Try
                            Dim myDropShadowEffect As Effects.DropShadowEffect = New DropShadowEffect()
                            myDropShadowEffect.Color = Colors.DarkGray
                            Control.Effect = myDropShadowEffect
                        Catch ex As Exception
                        End Try
                        AddHandler Control.MouseEnter, AddressOf Wpf_Handler_MouseEnterCheckBox
                        AddHandler Control.MouseLeave, AddressOf Wpf_Handler_MouseLeaveCheckBox
                    Else
                        Control.Effect = Nothing
                    End If

                    ' Content is compared with "" through late binding. Non-text content that
                    ' cannot be converted to a string throws, and the outer Catch swallows it, so
                    ' that check box's children are then not walked. A second walk passes the
                    ' already processed text through Traduci again.
                    If Not Control.Content Is Nothing Then
                        If Control.Content <> "" Then
                            Control.Content = Traduci(Conv(Control.Content, VariantType.String), GlobalLanguage.Unknown)
                        End If
                    End If
                    Control.FontSize = 12
                    If GBL_FONT_BOLD Then
                        Control.FontWeight = FontWeights.Bold
                    Else
                        Control.FontWeight = FontWeights.Normal
                    End If

                    Try
                        Control.SetValue(ToolTipService.ShowOnDisabledProperty, True)
                    Catch ex As Exception
                        Dim Err As String = ""
                    End Try

                    ' The foreground colour uses the same SetWindow_AllowCustomBackground switch
                    ' as the border backgrounds.
                    If SetWindow_AllowCustomBackground Then
                        If GBL_WINDOW_FOREGROUND_COLOR <> "" Then
                            Try
                                Dim converter = New BrushConverter()
                                Dim mybrush = CType(converter.ConvertFromString(GBL_WINDOW_FOREGROUND_COLOR), Brush)
                                Control.Foreground = mybrush
                            Catch ex As Exception
                            End Try
                        End If
                    End If

                ' Radio buttons share the check box hover handlers, so on leave they also return
                ' to the dark gray shadow.
                Case "System.Windows.Controls.RadioButton"
                    Dim Control As System.Windows.Controls.RadioButton = CType(Root, System.Windows.Controls.RadioButton)
                    If GBL_WPF_SHADOW_ENABLED Then
                        Try
                            Dim myDropShadowEffect As Effects.DropShadowEffect = New DropShadowEffect()
                            myDropShadowEffect.Color = Colors.DarkGray
                            Control.Effect = myDropShadowEffect
                        Catch ex As Exception
                        End Try
                        AddHandler Control.MouseEnter, AddressOf Wpf_Handler_MouseEnterCheckBox
                        AddHandler Control.MouseLeave, AddressOf Wpf_Handler_MouseLeaveCheckBox
                    Else
                        Control.Effect = Nothing
                    End If

                    If Not Control.Content Is Nothing Then
                        If Control.Content <> "" Then
                            Control.Content = Traduci(Conv(Control.Content, VariantType.String), GlobalLanguage.Unknown)
                        End If
                    End If

                    Try
                        Control.SetValue(ToolTipService.ShowOnDisabledProperty, True)
                    Catch ex As Exception
                        Dim Err As String = ""
                    End Try

                    Control.FontSize = 12
                    If GBL_FONT_BOLD Then
                        Control.FontWeight = FontWeights.Bold
                    Else
                        Control.FontWeight = FontWeights.Normal
                    End If

                    If SetWindow_AllowCustomBackground Then
                        If GBL_WINDOW_FOREGROUND_COLOR <> "" Then
                            Try
                                Dim converter = New BrushConverter()
                                Dim mybrush = CType(converter.ConvertFromString(GBL_WINDOW_FOREGROUND_COLOR), Brush)
                                Control.Foreground = mybrush
                            Catch ex As Exception
                            End Try
                        End If
                    End If

                ' Combo boxes always get the hover handlers, whatever the shadow setting. On
                ' enter, Wpf_MouseEnterControl also rebuilds their tooltip from the selected item.
                Case "System.Windows.Controls.ComboBox"
                    Dim CB As ComboBox = CType(Root, ComboBox)

                    If GBL_WPF_SHADOW_ENABLED Then
                        Dim myDropShadowEffect As Effects.DropShadowEffect = New DropShadowEffect()
                        CB.Effect = myDropShadowEffect
                    Else
                        CB.Effect = Nothing
                    End If

                    AddHandler CB.MouseEnter, AddressOf Wpf_Handler_MouseEnterControl
                    AddHandler CB.MouseLeave, AddressOf Wpf_Handler_MouseLeaveControl

                    CB.FontSize = 12
                    If GBL_FONT_BOLD Then
                        CB.FontWeight = FontWeights.Bold
                    Else
                        CB.FontWeight = FontWeights.Normal
                    End If

                    Try
                        CB.SetValue(ToolTipService.ShowOnDisabledProperty, True)
                    Catch ex As Exception
                        Dim Err As String = ""
                    End Try

                Case "System.Windows.Controls.TabItem"
                    Dim TD As TabItem = CType(Root, TabItem)
                    ' The header is passed to Traduci whatever its type. Unlike the other
                    ' text-bearing controls, there is no Nothing or empty check first.
                    TD.Header = Traduci(TD.Header, GlobalLanguage.Unknown)

                Case "System.Windows.Controls.TabControl"
                    Dim TD As TabControl = CType(Root, TabControl)
                    TD.FontSize = 12
                    If GBL_FONT_BOLD Then
                        TD.FontWeight = FontWeights.Bold
                    Else
                        TD.FontWeight = FontWeights.Normal
                    End If

                Case Else
                    Dim W As String = ""

            End Select

            ' Logical children include plain strings, such as a button's text content, and these
            ' are skipped. RowDefinitions are skipped too. Each child's whole subtree is finished
            ' before the next child, depth first.
            For Each obj As Object In LogicalTreeHelper.GetChildren(Root)
                Dim DD As String = obj.GetType().ToString()

                If DD = "System.String" Then

                Else
                    If DD = "System.Windows.Controls.RowDefinition" Then
                        Continue For
                    End If
                    Wpf_SetWindow_Recursive(obj, NLiv + 1)
                End If
            Next

        Catch ex As Exception
            Dim W As String = ""
        End Try
    End Sub
    ''' <summary>
    ''' Passes non-empty Content through Traduci, then applies Arial 12 and the global bold and
    ''' foreground settings. Non-text Content is compared late-bound and can throw. Nothing here
    ''' catches that, so the calling walk's Try decides what happens next.
    ''' </summary>
    Public Sub WPF_SetWindows_Recursive_Label(ByRef LB As Label)
        If Not LB.Content Is Nothing Then
            If LB.Content <> "" Then
                LB.Content = Traduci(Conv(LB.Content, VariantType.String), GlobalLanguage.Unknown)
            End If
        End If

        LB.FontFamily = New FontFamily("Arial")
        LB.FontSize = 12
        If GBL_FONT_BOLD Then
            LB.FontWeight = FontWeights.Bold
        Else
            LB.FontWeight = FontWeights.Normal
        End If

        If SetWindow_AllowCustomBackground Then
            If GBL_WINDOW_FOREGROUND_COLOR <> "" Then
                Try
                    Dim converter = New BrushConverter()
                    Dim mybrush = CType(converter.ConvertFromString(GBL_WINDOW_FOREGROUND_COLOR), Brush)
                    LB.Foreground = mybrush
                Catch ex As Exception
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Multi-line boxes (AcceptsReturn) get an automatic vertical scroll bar; single-line boxes get
    ''' none. Names containing NoShadow keep their current effect and get no hover handlers. Every
    ''' text box gets the numeric KeyUp handler, which itself acts only on right-aligned boxes.
    ''' </summary>
    Public Sub WPF_SetWindows_Recursive_TextBox(ByRef TB As TextBox)

        If TB.AcceptsReturn Then
            TB.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
        Else
            TB.VerticalScrollBarVisibility = ScrollBarVisibility.Hidden
        End If

        TB.FontFamily = New FontFamily("Arial")
        TB.FontSize = 12
        If GBL_FONT_BOLD Then
            TB.FontWeight = FontWeights.Bold
        Else
            TB.FontWeight = FontWeights.Normal
        End If

        Try
            TB.SetValue(ToolTipService.ShowOnDisabledProperty, True)
        Catch ex As Exception
        End Try

        If InStr(TB.Name, "NoShadow") = 0 Then
            If GBL_WPF_SHADOW_ENABLED Then
                Dim myDropShadowEffect As Effects.DropShadowEffect = New DropShadowEffect()
                TB.Effect = myDropShadowEffect
                AddHandler TB.MouseEnter, AddressOf Wpf_Handler_MouseEnterTextBox
                AddHandler TB.MouseLeave, AddressOf Wpf_Handler_MouseLeaveTextBox
            Else
                TB.Effect = Nothing
            End If
        End If

        ' Attached on every walk, so a box walked twice runs the handler twice on each key
        ' release.
        AddHandler TB.KeyUp, AddressOf Wpf_TextBox_EventoKeyUp_BLOCNUM_PUNTO

    End Sub


    ''' <summary>
    ''' Passes non-empty text through Traduci and sets weight, tooltip behaviour and either a header
    ''' style or the custom foreground.
    ''' </summary>
    Public Sub WPF_SetWindows_Recursive_TextBlock(ByRef TB As TextBlock)
        If Not TB.Text Is Nothing Then
            If TB.Text <> "" Then
                TB.Text = Traduci(Conv(TB.Text, VariantType.String), GlobalLanguage.Unknown)
            End If
        End If

        ' A freshly created TextBlock gives the current default font size. Only text blocks still
        ' at that default are set to 12, so sizes set in markup are kept.
        Try
            Dim TextBl As TextBlock = New TextBlock()
            If TextBl.FontSize = TB.FontSize Then
                TB.FontSize = 12
            End If
        Catch ex As Exception
        End Try

        If GBL_FONT_BOLD Then
            TB.FontWeight = FontWeights.Bold
        Else
            TB.FontWeight = FontWeights.Normal
        End If

        Try
            TB.SetValue(ToolTipService.ShowOnDisabledProperty, True)
        Catch ex As Exception
            Dim Err As String = ""
        End Try


        ' txtHeader takes the TextBlock_Header style instead of the custom foreground. If that
        ' resource is missing, it gets neither.
        Select Case TB.Name
            Case "txtHeader"
                Dim StyleName As String = "TextBlock_Header"
                If (Application.Current.Resources(StyleName) IsNot Nothing) Then
                    TB.Style = CType(Application.Current.Resources(StyleName), Style)
                End If
            Case Else
                If SetWindow_AllowCustomBackground Then
                    If GBL_WINDOW_FOREGROUND_COLOR <> "" Then
                        Try
                            Dim converter = New BrushConverter()
                            Dim mybrush = CType(converter.ConvertFromString(GBL_WINDOW_FOREGROUND_COLOR), Brush)
                            TB.Foreground = mybrush
                        Catch ex As Exception
                        End Try
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Same shadow, hover and font treatment as combo boxes. The Short format shows dates in the
    ''' culture's short date pattern.
    ''' </summary>
    Public Sub WPF_SetWindows_Recursive_DatePicker(ByRef TB As DatePicker)
        If GBL_WPF_SHADOW_ENABLED Then
            Dim myDropShadowEffect As Effects.DropShadowEffect = New DropShadowEffect()
            TB.Effect = myDropShadowEffect
        Else
            TB.Effect = Nothing
        End If

        AddHandler TB.MouseEnter, AddressOf Wpf_Handler_MouseEnterControl
        AddHandler TB.MouseLeave, AddressOf Wpf_Handler_MouseLeaveControl

        TB.FontFamily = New FontFamily("Arial")
        TB.FontSize = 12
        If GBL_FONT_BOLD Then
            TB.FontWeight = FontWeights.Bold
        Else
            TB.FontWeight = FontWeights.Normal
        End If
        TB.SelectedDateFormat = DatePickerFormat.Short
        Try
            TB.SetValue(ToolTipService.ShowOnDisabledProperty, True)
        Catch ex As Exception
            Dim Err As String = ""
        End Try
    End Sub

    ''' <summary>
    ''' Chooses an icon and tooltip text from the button's upper-cased Name, then applies the
    ''' shadow. The Select blocks test different name prefixes one after another, and a later match
    ''' overwrites icona, Controllo and DescrToolTip, so the exact-name block at the end wins. For
    ''' example, BTNDEL_UP with Content x first matches the 6-character BTNDEL block and gets
    ''' DEL.png, then the exact case BTNDEL_UP replaces it with DEL_UP.png. Controllo changes only
    ''' when the icon file exists, so a missing later file keeps the earlier image while the tooltip
    ''' text still changes.
    ''' </summary>
    Public Sub WPF_SetWindows_Recursive_Button(ByRef BD As Controls.Button)
        Dim icona As String = ""
        Dim Controllo As Controls.Image = Nothing
        Dim DescrToolTip As String = ""
        ' A button that already has a tooltip keeps it: the step at the end fills in DescrToolTip
        ' only when the tooltip is empty.
        If Conv(BD.ToolTip, VariantType.String, "") <> "" Then
            DescrToolTip = Traduci(BD.ToolTip)
        End If

        ' Mid(..., 1, 5) takes the first five characters, so names such as BtnGo and BTNGOCLIENT
        ' both match. When a prefix matches, Content is compared late-bound, and non-text content
        ' throws out of this method to the caller's Try.
        Select Case Mid(UCase(BD.Name), 1, 5)
            Case "BTNGO"
                If BD.Content = "V" Or UCase(BD.Content) = "VAI" Then
                    icona = APPLICATION_PATH + "\go.png"
                    If IO.IOExist(icona) Then
                        Controllo = Wpf_CreaImagine(icona, 16, 16)
                    End If
                    DescrToolTip = Traduci("Gestione")
                End If
        End Select

        Select Case Mid(UCase(BD.Name), 1, 14)
            Case "BTNEXPCALENDAR"
                If BD.Content = "V" Or UCase(BD.Content) = "VAI" Then
                    icona = APPLICATION_PATH + "\calendar.png"
                    If IO.IOExist(icona) Then
                        Controllo = Wpf_CreaImagine(icona, 16, 16)
                    End If
                    DescrToolTip = Traduci("Esporta su Calendario di Windows")
                End If
        End Select

        Select Case Mid(UCase(BD.Name), 1, 6)

            Case "BTNINS"
                If BD.Content = "I" Then
                    icona = APPLICATION_PATH + "\insrow.png"
                    If IO.IOExist(icona) Then
                        Controllo = Wpf_CreaImagine(icona, 16, 16)
                    End If
                    DescrToolTip = Traduci("Inserisci")
                End If

        End Select
        Select Case Mid(UCase(BD.Name), 1, 6)

            Case "BTNCNV"
                If BD.Content = "C" Then
                    icona = APPLICATION_PATH + "\convert.png"
                    If IO.IOExist(icona) Then
                        Controllo = Wpf_CreaImagine(icona, 16, 16)
                    End If
                    DescrToolTip = Traduci("Converti")
                End If

        End Select

        Select Case Mid(UCase(BD.Name), 1, 10)

            Case "BTNSHOWPWD"
                If BD.Content = "*" Then
                    icona = APPLICATION_PATH + "\show.png"
                    If IO.IOExist(icona) Then
                        Controllo = Wpf_CreaImagine(icona, 16, 16)
                    End If
                    DescrToolTip = Traduci("Mostra Password")
                End If

        End Select

        Select Case Mid(UCase(BD.Name), 1, 7)

            Case "BTNFIND"
                If BD.Content = "C" Then
                    icona = APPLICATION_PATH + "\search.png"
                    If IO.IOExist(icona) Then
                        Controllo = Wpf_CreaImagine(icona, 16, 16)
                    End If
                    DescrToolTip = Traduci("Ricerca")
                End If

        End Select

        Select Case Mid(UCase(BD.Name), 1, 6)

            Case "BTNRIC"
                If BD.Content = "?" Then
                    icona = APPLICATION_PATH + "\search.png"
                    If IO.IOExist(icona) Then
                        Controllo = Wpf_CreaImagine(icona, 16, 16)
                    End If
                    DescrToolTip = Traduci("Ricerca")
                End If

        End Select

        Select Case Mid(UCase(BD.Name), 1, 7)

            Case "BTNSORT"
                If BD.Content = "O" Then
                    icona = APPLICATION_PATH + "\sort.png"
                    If IO.IOExist(icona) Then
                        Controllo = Wpf_CreaImagine(icona, 16, 16)
                    End If
                    DescrToolTip = Traduci("Ordina")
                End If

        End Select

        Select Case Mid(UCase(BD.Name), 1, 8)

            Case "BTNSELEZ"
                ' The list-mover buttons use 96x32 images and the small action buttons 16x16. The
                ' size is fixed per block, not taken from the button.
                If BD.Content = ">" Then
                    Try
                        icona = APPLICATION_PATH + "\SELEZ.png"
                        If IO.IOExist(icona) Then
                            Controllo = Wpf_CreaImagine(icona, 96, 32)
                        End If
                        DescrToolTip = Traduci("Aggiungi")
                    Catch ex As Exception
                    End Try
                End If

        End Select
        Select Case Mid(UCase(BD.Name), 1, 6)

            ' Matches only a lowercase x as Content. A name such as BTNDELETE_ROW with Content x
            ' is caught here first and then overwritten by the BTNDELETE_ block.
            Case "BTNDEL"
                If BD.Content = "x" Then
                    Try
                        icona = APPLICATION_PATH + "\DEL.png"
                        If IO.IOExist(icona) Then
                            Controllo = Wpf_CreaImagine(icona, 96, 32)
                        End If
                        DescrToolTip = Traduci("Togli")
                    Catch ex As Exception
                    End Try
                End If

        End Select


        ' BTNSELALL and BTNDELALL need no particular Content.
        Select Case Mid(UCase(BD.Name), 1, 9)

            Case "BTNSELALL"
                Try
                    icona = APPLICATION_PATH + "\SELEZALL.png"
                    If IO.IOExist(icona) Then
                        Controllo = Wpf_CreaImagine(icona, 96, 32)
                    End If
                    DescrToolTip = Traduci("Aggiungi Tutto")
                Catch ex As Exception
                End Try

            Case "BTNDELALL"
                Try
                    icona = APPLICATION_PATH + "\DELALL.png"
                    If IO.IOExist(icona) Then
                        Controllo = Wpf_CreaImagine(icona, 96, 32)
                    End If
                    DescrToolTip = Traduci("Togli Tutto")
                Catch ex As Exception
                End Try

        End Select

        Select Case Mid(UCase(BD.Name), 1, 7)

            Case "BTNSUCC"
                If BD.Content = "->" Then
                    Try
                        icona = APPLICATION_PATH + "\SELEZALL.png"
                        If IO.IOExist(icona) Then
                            Controllo = Wpf_CreaImagine(icona, 96, 32)
                        End If
                        DescrToolTip = Traduci("Avanti")
                    Catch ex As Exception
                    End Try
                End If
            Case "BTNPREC"
                If BD.Content = "[-" Then
                    Try
                        icona = APPLICATION_PATH + "\DELALL.png"
                        If IO.IOExist(icona) Then
                            Controllo = Wpf_CreaImagine(icona, 96, 32)
                        End If
                        DescrToolTip = Traduci("Indietro")
                    Catch ex As Exception
                    End Try
                End If

        End Select


        ' For the BTNCONFIRM_, BTNSAVE_, BTNDELETE_ and BTNTOTAL_ families, the tooltip is the
        ' Traduci result of the button's Content. A fixed text is used only when that result is
        ' empty. BTNEXECUTE_ has no such fallback.
        Select Case Mid(UCase(BD.Name), 1, 11)

            Case "BTNCONFIRM_"
                Dim versionemacbookpro As Boolean = True
                Try
                    icona = APPLICATION_PATH + "\OK.png"
                    If IO.IOExist(icona) Then
                        Controllo = Wpf_CreaImagine(icona, 96, 32)
                    End If
                    DescrToolTip = Traduci(BD.Content)
                    If Conv(DescrToolTip, VariantType.String, "") = "" Then
                        DescrToolTip = Traduci("Conferma")
                    End If
                Catch ex As Exception
                End Try

        End Select

        Select Case Mid(UCase(BD.Name), 1, 8)

            Case "BTNSAVE_"
                Dim versionemacbookpro As Boolean = True
                Try
                    icona = APPLICATION_PATH + "\Save.png"
                    If IO.IOExist(icona) Then
                        Controllo = Wpf_CreaImagine(icona, 32, 32)
                    End If
                    DescrToolTip = Traduci(BD.Content)
                    If Conv(DescrToolTip, VariantType.String, "") = "" Then
                        DescrToolTip = Traduci("Salva")
                    End If
                Catch ex As Exception
                End Try

        End Select

        Select Case Mid(UCase(BD.Name), 1, 10)

            Case "BTNDELETE_"
                Dim versionemacbookpro As Boolean = True
                Try
                    icona = APPLICATION_PATH + "\Delete.png"
                    If IO.IOExist(icona) Then
                        Controllo = Wpf_CreaImagine(icona, 32, 32)
                    End If
                    DescrToolTip = Traduci(BD.Content)
                    If Conv(DescrToolTip, VariantType.String, "") = "" Then
                        DescrToolTip = Traduci("Elimina")
                    End If
                Catch ex As Exception
                End Try

        End Select

        Select Case Mid(UCase(BD.Name), 1, 11)

            Case "BTNEXECUTE_"
                Dim versionemacbookpro As Boolean = True
                Try
                    icona = APPLICATION_PATH + "\EXECUTE.png"
                    If IO.IOExist(icona) Then
                        Controllo = Wpf_CreaImagine(icona, 96, 32)
                    End If
                    DescrToolTip = Traduci(BD.Content)
                Catch ex As Exception
                End Try

        End Select

        Select Case Mid(UCase(BD.Name), 1, 9)

            Case "BTNTOTAL_"
                Dim versionemacbookpro As Boolean = True
                Try
                    icona = APPLICATION_PATH + "\LW_TOTAL.gif"
                    If IO.IOExist(icona) Then
                        Controllo = Wpf_CreaImagine(icona, 16, 16)
                    End If
                    DescrToolTip = Traduci(BD.Content)
                    If Conv(DescrToolTip, VariantType.String, "") = "" Then
                        DescrToolTip = Traduci("Calcola")
                    End If
                Catch ex As Exception
                End Try

        End Select


        Select Case Mid(UCase(BD.Name), 1, 9)

            Case "BTNPAGATO"
                icona = APPLICATION_PATH + "\Forward.png"
                If IO.IOExist(icona) Then
                    Controllo = Wpf_CreaImagine(icona, 16, 16)
                End If
                DescrToolTip = Traduci("Pagato")

        End Select

        Select Case Mid(UCase(BD.Name), 1, 11)

            Case "BTNPRINT16_"
                icona = APPLICATION_PATH + "\Print.png"
                If IO.IOExist(icona) Then
                    Controllo = Wpf_CreaImagine(icona, 16, 16)
                End If
                DescrToolTip = Traduci("Stampa")

        End Select

        Select Case Mid(UCase(BD.Name), 1, 12)

            Case "BTNINSERTROW"
                Try
                    icona = APPLICATION_PATH + "\Import.png"
                    If IO.IOExist(icona) Then
                        Controllo = Wpf_CreaImagine(icona, 32, 32)
                    End If
                    DescrToolTip = Traduci("Inserisci Ultima Riga")
                Catch ex As Exception
                End Try

        End Select

        ' Exact names are tested last, so they take priority over any prefix block above. Several
        ' accept both the BTNX and BTN_X spelling.
        Select Case UCase(BD.Name)

            Case "BTNEXIT", "BTN_EXIT"
                icona = APPLICATION_PATH + "\Exit.png"
                If IO.IOExist(icona) Then
                    Controllo = Wpf_CreaImagine(icona, 32, 32)
                End If
                DescrToolTip = Traduci("Uscita")

            Case "BTNHELP", "BTN_HELP"
                icona = APPLICATION_PATH + "\Help.png"
                If IO.IOExist(icona) Then
                    Controllo = Wpf_CreaImagine(icona, 32, 32)
                End If
                DescrToolTip = Traduci("Guida")

            Case "BTNINFO"
                icona = APPLICATION_PATH + "\Info.png"
                If IO.IOExist(icona) Then
                    Controllo = Wpf_CreaImagine(icona, 32, 32)
                End If
                DescrToolTip = Traduci("Informazioni")

            Case "BTNINFO16"
                icona = APPLICATION_PATH + "\Info.png"
                If IO.IOExist(icona) Then
                    Controllo = Wpf_CreaImagine(icona, 16, 16)
                End If
                DescrToolTip = Traduci("Informazioni")

            Case "BTNNEW", "BTN_NEW"
                icona = APPLICATION_PATH + "\New.png"
                If IO.IOExist(icona) Then
                    Controllo = Wpf_CreaImagine(icona, 32, 32)
                End If
                DescrToolTip = Traduci("Nuovo")

            Case "BTNOPEN", "BTN_OPEN"
                icona = APPLICATION_PATH + "\Open.png"
                If IO.IOExist(icona) Then
                    Controllo = Wpf_CreaImagine(icona, 32, 32)
                End If
                DescrToolTip = Traduci("Apri")

            Case "BTNSAVE", "BTN_SAVE"
                icona = APPLICATION_PATH + "\Save.png"
                If IO.IOExist(icona) Then
                    Controllo = Wpf_CreaImagine(icona, 32, 32)
                End If
                DescrToolTip = Traduci("Salva")

            Case "BTNDELETE", "BTN_DELETE"
                icona = APPLICATION_PATH + "\Delete.png"
                If IO.IOExist(icona) Then
                    Controllo = Wpf_CreaImagine(icona, 32, 32)
                End If
                DescrToolTip = Traduci("Elimina")

            Case "BTNPRINT", "BTN_PRINT"
                icona = APPLICATION_PATH + "\Print.png"
                If IO.IOExist(icona) Then
                    Controllo = Wpf_CreaImagine(icona, 32, 32)
                End If
                DescrToolTip = Traduci("Stampa")

            Case "BTNPRINTPREVIEW", "BTN_PRINTPREVIEW"
                icona = APPLICATION_PATH + "\PrintPreview.png"
                If IO.IOExist(icona) Then
                    Controllo = Wpf_CreaImagine(icona, 32, 32)
                End If
                DescrToolTip = Traduci("Anteprima di Stampa")

            Case "BTNPRINTPDF", "BTN_PRINTPDF"
                icona = APPLICATION_PATH + "\PDF.png"
                If IO.IOExist(icona) Then
                    Controllo = Wpf_CreaImagine(icona, 32, 32)
                End If
                DescrToolTip = Traduci("Stampa PDF")

            Case "BTNCONFERMA"
                icona = APPLICATION_PATH + "\CONFERMA.png"
                If IO.IOExist(icona) Then
                    Controllo = Wpf_CreaImagine(icona, 32, 32)
                End If
                DescrToolTip = Traduci("OK")

            Case "BTNSI"
                icona = APPLICATION_PATH + "\SI.png"
                If IO.IOExist(icona) Then
                    Controllo = Wpf_CreaImagine(icona, 32, 32)
                End If
                DescrToolTip = Traduci("SI")

            Case "BTNNO"
                icona = APPLICATION_PATH + "\NO.png"
                If IO.IOExist(icona) Then
                    Controllo = Wpf_CreaImagine(icona, 32, 32)
                End If
                DescrToolTip = Traduci("NO")

            Case "BTNOK", "BTN_OK"
                Try
                    icona = APPLICATION_PATH + "\OK.png"
                    If IO.IOExist(icona) Then
                        Controllo = Wpf_CreaImagine(icona, 96, 32)
                    End If
                    DescrToolTip = Traduci("Conferma")
                Catch ex As Exception
                End Try

            Case "BTNACQUISTA"
                Try
                    icona = APPLICATION_PATH + "\Acquista.png"
                    If IO.IOExist(icona) Then
                        Controllo = Wpf_CreaImagine(icona, 96, 32)
                    End If
                    DescrToolTip = Traduci("Inserisci Articolo")
                Catch ex As Exception
                End Try

            Case "BTNACQUISTATOGLI"
                Try
                    icona = APPLICATION_PATH + "\Acquista_Togli.png"
                    If IO.IOExist(icona) Then
                        Controllo = Wpf_CreaImagine(icona, 96, 32)
                    End If
                    DescrToolTip = Traduci("Elimina Articolo")
                Catch ex As Exception
                End Try

            Case "BTNCANCEL", "BTN_CANCEL"
                Try
                    icona = APPLICATION_PATH + "\Cancel.png"
                    If IO.IOExist(icona) Then
                        Controllo = Wpf_CreaImagine(icona, 96, 32)
                    End If
                    DescrToolTip = Traduci("Annulla")
                Catch ex As Exception
                End Try

            Case "BTNSELEZ_UP", "BTNSELEZ_UP2"
                Try
                    icona = APPLICATION_PATH + "\SELEZ_UP.png"
                    If IO.IOExist(icona) Then
                        Controllo = Wpf_CreaImagine(icona, 96, 32)
                    End If
                    DescrToolTip = Traduci("Aggiungi")
                Catch ex As Exception
                End Try

            Case "BTNDEL_UP", "BTNDEL_UP2"
                Try
                    icona = APPLICATION_PATH + "\DEL_UP.png"
                    If IO.IOExist(icona) Then
                        Controllo = Wpf_CreaImagine(icona, 96, 32)
                    End If
                    DescrToolTip = Traduci("Togli")
                Catch ex As Exception
                End Try

            Case Else

        End Select

        ' ShowImageToButton replaces the whole template with the image, so the button's text,
        ' border and background are no longer drawn. Buttons without a loaded icon keep their
        ' normal look.
        If Controllo IsNot Nothing Then
            ShowImageToButton(Controllo, BD)
        End If

        ' Only an empty tooltip is filled. If no text was computed, it is set to Nothing.
        If Conv(BD.ToolTip, VariantType.String, "") = "" Then
            If DescrToolTip = "" Then
                BD.ToolTip = Nothing
            Else
                BD.ToolTip = DescrToolTip
            End If
        End If

        Try
            BD.SetValue(ToolTipService.ShowOnDisabledProperty, True)
        Catch ex As Exception
            Dim Err As String = ""
        End Try
        ' The effect is reset before the shadow decision, so repeated walks do not keep an old
        ' shadow. Names containing NoShadow end with no effect and no hover handlers.
        BD.Effect = Nothing
        If InStr(BD.Name, "NoShadow") = 0 Then
            If GBL_WPF_SHADOW_ENABLED Then
                Dim myDropShadowEffect As Effects.DropShadowEffect = New DropShadowEffect()
                BD.Effect = myDropShadowEffect
                AddHandler BD.MouseEnter, AddressOf Wpf_Handler_MouseEnterControl
                AddHandler BD.MouseLeave, AddressOf Wpf_Handler_MouseLeaveControl
            Else
                BD.Effect = Nothing
            End If
        End If

    End Sub


    ''' <summary>
    ''' Builds a MenuItem whose header and tooltip are passed through Traduci, with an optional
    ''' 16x16 icon, an optional Click handler and an optional keyboard shortcut bound on WND. Any
    ''' failure is swallowed and the item is still returned, possibly without its icon or shortcut.
    ''' </summary>
    Public Function Wpf_SetMenuItem(ByVal Description As String, _
                                    Optional ByVal MyHandler As RoutedEventHandler = Nothing, _
                                    Optional ByVal IconName As String = "", _
                                    Optional ByVal ToolTip As String = "", _
                                    Optional ByVal MyHandler2 As ExecutedRoutedEventHandler = Nothing, _
                                    Optional ByVal WND As System.Windows.Window = Nothing, _
                                    Optional ByVal InputGestureText As String = "", _
                                    Optional ByVal IGModKey As ModifierKeys = ModifierKeys.None, _
                                    Optional ByVal IGKey As Key = Key.None _
                                    ) As MenuItem
        Dim MnIt As New MenuItem()

        Try
            ' An empty description is shown as [?], so the item still has visible text.
            If Description = "" Then Description = "[?]"

            MnIt.Header = Traduci(Description)

            If ToolTip <> "" Then
                MnIt.ToolTip = Traduci(ToolTip)
            End If
            If IconName <> "" Then
                ' A bare file name is taken as relative to APPLICATION_PATH. Any name containing a
                ' backslash is used as given.
                If InStr(IconName, "\") = 0 Then
                    IconName = APPLICATION_PATH + "\" + IconName
                End If
                MnIt.Icon = Wpf_CreaImagine(IconName, 16, 16)
            End If
            If Not MyHandler Is Nothing Then
                AddHandler MnIt.Click, MyHandler
            End If

            If Not MyHandler2 Is Nothing Then
                ' A shortcut needs MyHandler2, a non-empty InputGestureText and WND together.
                ' Without all three, the gesture text is not shown either.
                If InputGestureText <> "" And Not WND Is Nothing Then
                    MnIt.InputGestureText = InputGestureText

                    ' The modifier is read from the text only when the caller passed none, using
                    ' case-insensitive prefixes; for example, ctrl-S gives Control. Only one
                    ' modifier can come from the text, so Ctrl-Shift-S yields Control alone.
                    If IGModKey = ModifierKeys.None Then
                        IGModKey = ModifierKeys.None
                        If UCase(Left(InputGestureText, 5)) = "CTRL-" Then IGModKey = ModifierKeys.Control
                        If UCase(Left(InputGestureText, 4)) = "ALT-" Then IGModKey = ModifierKeys.Alt
                        If UCase(Left(InputGestureText, 6)) = "SHIFT-" Then IGModKey = ModifierKeys.Shift
                        If UCase(Left(InputGestureText, 4)) = "WND-" Then IGModKey = ModifierKeys.Windows
                    End If

                    ' The key is read from the end of the text. Letters need a dash before them
                    ' (-A to -Z); F1 to F12, ESC, ENTER or INVIO, INS, CANC, FINE, PGUP and PGDOWN
                    ' match without one. For Ctrl-F10, the last two characters "10" match nothing
                    ' and the last three give F10. Text that matches no test leaves Key.None.
                    If IGKey = Key.None Then

                        If UCase(Right(InputGestureText, 2)) = "-A" Then IGKey = Key.A
                        If UCase(Right(InputGestureText, 2)) = "-B" Then IGKey = Key.B
                        If UCase(Right(InputGestureText, 2)) = "-C" Then IGKey = Key.C
                        If UCase(Right(InputGestureText, 2)) = "-D" Then IGKey = Key.D
                        If UCase(Right(InputGestureText, 2)) = "-E" Then IGKey = Key.E
                        If UCase(Right(InputGestureText, 2)) = "-F" Then IGKey = Key.F
                        If UCase(Right(InputGestureText, 2)) = "-G" Then IGKey = Key.G
                        If UCase(Right(InputGestureText, 2)) = "-H" Then IGKey = Key.H
                        If UCase(Right(InputGestureText, 2)) = "-I" Then IGKey = Key.I
                        If UCase(Right(InputGestureText, 2)) = "-J" Then IGKey = Key.J
                        If UCase(Right(InputGestureText, 2)) = "-K" Then IGKey = Key.K
                        If UCase(Right(InputGestureText, 2)) = "-L" Then IGKey = Key.L
                        If UCase(Right(InputGestureText, 2)) = "-M" Then IGKey = Key.M
                        If UCase(Right(InputGestureText, 2)) = "-N" Then IGKey = Key.N
                        If UCase(Right(InputGestureText, 2)) = "-O" Then IGKey = Key.O
                        If UCase(Right(InputGestureText, 2)) = "-P" Then IGKey = Key.P
                        If UCase(Right(InputGestureText, 2)) = "-Q" Then IGKey = Key.Q
                        If UCase(Right(InputGestureText, 2)) = "-R" Then IGKey = Key.R
                        If UCase(Right(InputGestureText, 2)) = "-S" Then IGKey = Key.S
                        If UCase(Right(InputGestureText, 2)) = "-T" Then IGKey = Key.T
                        If UCase(Right(InputGestureText, 2)) = "-U" Then IGKey = Key.U
                        If UCase(Right(InputGestureText, 2)) = "-V" Then IGKey = Key.V
                        If UCase(Right(InputGestureText, 2)) = "-W" Then IGKey = Key.W
                        If UCase(Right(InputGestureText, 2)) = "-X" Then IGKey = Key.X
                        If UCase(Right(InputGestureText, 2)) = "-Y" Then IGKey = Key.Y
                        If UCase(Right(InputGestureText, 2)) = "-Z" Then IGKey = Key.Z

                        If UCase(Right(InputGestureText, 2)) = "F1" Then IGKey = Key.F1
                        If UCase(Right(InputGestureText, 2)) = "F2" Then IGKey = Key.F2
                        If UCase(Right(InputGestureText, 2)) = "F3" Then IGKey = Key.F3
                        If UCase(Right(InputGestureText, 2)) = "F4" Then IGKey = Key.F4
                        If UCase(Right(InputGestureText, 2)) = "F5" Then IGKey = Key.F5
                        If UCase(Right(InputGestureText, 2)) = "F6" Then IGKey = Key.F6
                        If UCase(Right(InputGestureText, 2)) = "F7" Then IGKey = Key.F7
                        If UCase(Right(InputGestureText, 2)) = "F8" Then IGKey = Key.F8
                        If UCase(Right(InputGestureText, 2)) = "F9" Then IGKey = Key.F9
                        If UCase(Right(InputGestureText, 3)) = "F10" Then IGKey = Key.F10
                        If UCase(Right(InputGestureText, 3)) = "F11" Then IGKey = Key.F11
                        If UCase(Right(InputGestureText, 3)) = "F12" Then IGKey = Key.F12


                        If UCase(Right(InputGestureText, 3)) = "ESC" Then IGKey = Key.Escape
                        If UCase(Right(InputGestureText, 5)) = "ENTER" Then IGKey = Key.Return
                        If UCase(Right(InputGestureText, 5)) = "INVIO" Then IGKey = Key.Return

                        If UCase(Right(InputGestureText, 3)) = "INS" Then IGKey = Key.Insert
                        If UCase(Right(InputGestureText, 4)) = "CANC" Then IGKey = Key.Delete
                        If UCase(Right(InputGestureText, 4)) = "FINE" Then IGKey = Key.End
                        If UCase(Right(InputGestureText, 4)) = "PGUP" Then IGKey = Key.Prior
                        If UCase(Right(InputGestureText, 6)) = "PGDOWN" Then IGKey = Key.Next

                    End If

                    ' Each item gets its own RoutedCommand carrying the gesture. The binding on
                    ' WND runs MyHandler2 when the keys are pressed while focus is inside WND. The
                    ' MenuItem's Command is not set, so a click still goes only through MyHandler.
                    ' WPF's KeyGesture throws for a letter key with no modifier; that is caught,
                    ' and the item comes back with its gesture text but no binding.
                    Dim myCommand As RoutedCommand = New RoutedCommand()
                    myCommand.InputGestures.Add(New KeyGesture(IGKey, IGModKey))

                    WND.CommandBindings.Add(New CommandBinding(myCommand, MyHandler2))

                End If
            End If

        Catch ex As Exception
        End Try
        Return MnIt
    End Function

    Public Function Wpf_SetMenuSeparator() As Separator
        Dim Separatore As Separator = New Separator()

        Return Separatore
    End Function
    ''' <summary>
    ''' Gives the button a new ControlTemplate whose only visual is an Image with the given source,
    ''' width and height. If anything fails, the old template stays.
    ''' </summary>
    Public Sub ShowImageToButton(ByVal myImage As Controls.Image, ByVal BD As Controls.Button)
        Try
            Dim template As ControlTemplate = New ControlTemplate(GetType(Controls.Button))
            Dim element As FrameworkElementFactory = New FrameworkElementFactory(GetType(Controls.Image))
            element.SetValue(Controls.Image.SourceProperty, myImage.Source)
            element.SetValue(Controls.Image.WidthProperty, myImage.Width)
            element.SetValue(Controls.Image.HeightProperty, myImage.Height)
            template.VisualTree = element
            BD.Template = template
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Shows an OK/Cancel box and returns True only for OK. In web, web-service and job runs,
    ''' Wpf_MessageBox reports OK without asking, so this returns True there.
    ''' </summary>
    Public Function Wpf_MessageBox_SI_NO(ByVal Msg As String, Optional ByVal Header As String = "") As Boolean
        Dim Ritorno As Boolean = False
        If Wpf_MessageBox(Msg, Header, Forms.MessageBoxButtons.OKCancel) = Forms.DialogResult.OK Then
            Ritorno = True
        End If
        Return Ritorno
    End Function

    ''' <summary>
    ''' Web, web-service and job runs only call Messaggio and report OK. Desktop runs go to
    ''' Wpf_MessageBoxDeskTop after the header cleanup below.
    ''' </summary>
    Public Function Wpf_MessageBox(ByVal Msg As String, Optional ByVal Header As String = "", _
                                   Optional ByVal TipoForm As Forms.MessageBoxButtons = Forms.MessageBoxButtons.OK, _
                                   Optional ByVal icon As MessageBoxImage = MessageBoxImage.None, _
                                   Optional ByVal defaultRes As MessageBoxResult = MessageBoxResult.None, _
                                   Optional ByVal inTextBox As Boolean = False, _
                                   Optional ByVal ChrCourier As Boolean = False _
                                   ) As System.Windows.Forms.DialogResult

        ' The three run types are tested in this order, and any of them skips the dialog. A caller
        ' that waits for Yes receives OK instead.
        If IsWebProject() Then
            Dim dr As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.OK
            Messaggio(Msg)
            Return dr

        ElseIf IsWebService() Then
            Dim dr As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.OK
            Messaggio(Msg)
            Return dr
        ElseIf IsJobProject() Then
            Dim dr As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.OK
            Messaggio(Msg)
            Return dr
        Else
            ' A header ending in " (Name)", as SetWindow builds titles, is cut to the text before
            ' " (" and wrapped in brackets. The search starts 15 characters before the end. For
            ' example, "Orders (OrdersWnd)" is 18 characters, so the search starts at position 3,
            ' finds " (" at 7 and gives "[Orders]". A Name longer than 13 characters puts " ("
            ' before the search start, and the header is then left as it is.
            If Right(Header, 1) = ")" Then
                Dim Ln As Integer = Header.Length
                Dim Pos As String = InStr(Math.Max(1, Ln - 15), Header, " (")

                If CType(Pos, Double) > 0 Then
                    Header = "[" + Mid(Header, 1, CType(Pos, Double) - 1) + "]"
                End If
            End If
            Return Wpf_MessageBoxDeskTop(Msg, Header, TipoForm, icon, defaultRes, inTextBox, ChrCourier)
        End If
    End Function
    ''' <summary>
    ''' The old style shows the system MessageBox. The new style shows Wpf_MsgBox on top and maps
    ''' its true or false result to Yes/No for YesNo, and to OK/Cancel for every other button set,
    ''' including YesNoCancel. icon and defaultRes affect only the old-style path.
    ''' </summary>
    Private Function Wpf_MessageBoxDeskTop(ByVal Msg As String, Optional ByVal Header As String = "", _
                                           Optional ByVal TipoForm As Forms.MessageBoxButtons = Forms.MessageBoxButtons.OK, _
                                           Optional ByVal icon As MessageBoxImage = MessageBoxImage.None, _
                                           Optional ByVal defaultRes As MessageBoxResult = MessageBoxResult.None, _
                                           Optional ByVal inTextBox As Boolean = False, _
                                           Optional ByVal ChrCourier As Boolean = False _
                                           ) As System.Windows.Forms.DialogResult

        If GBL_WPF_MSGBOX_OLDSTYLE Then
            ' This passes Forms.MessageBoxButtons where WPF MessageBoxButton is expected, and
            ' casts MessageBoxResult back to Forms.DialogResult. It depends on the two enums
            ' sharing numeric values: OK=1, Cancel=2, Yes=6, No=7 for results, and OK=0,
            ' OKCancel=1, YesNoCancel=3, YesNo=4 for buttons.
            ' Callers pass Forms.MessageBoxDefaultButton.Button2 (256), which is not a result: it is the No of their YesNo.
            If defaultRes = CType(Forms.MessageBoxDefaultButton.Button2, MessageBoxResult) Then defaultRes = MessageBoxResult.No
            Return CType(System.Windows.MessageBox.Show(Msg, Header, TipoForm, icon, defaultRes), Forms.DialogResult)
        Else
            Dim MB As New Wpf_MsgBox(Msg, Header, TipoForm, , , , inTextBox, ChrCourier)
            MB.Topmost = True
            ' ShowDialog returns a nullable Boolean. GetValueOrDefault turns a missing result into
            ' False, which takes the No/Cancel branch.
            If MB.ShowDialog.GetValueOrDefault() Then

                Select Case TipoForm
                    Case Forms.MessageBoxButtons.YesNo
                        Return Forms.DialogResult.Yes
                    Case Else
                        Return Forms.DialogResult.OK
                End Select
            Else

                Select Case TipoForm
                    Case Forms.MessageBoxButtons.YesNo
                        Return Forms.DialogResult.No
                    Case Else
                        Return Forms.DialogResult.Cancel
                End Select
            End If
        End If
    End Function
    ''' <summary>
    ''' Uses the plain VB InputBox on old-style or web runs, and Wpf_Input_Box otherwise. Both give
    ''' "" on cancel, so an empty answer and a cancel look the same to callers.
    ''' </summary>
    Public Function Wpf_InputBox(ByVal Prompt As String, Optional ByVal Title As String = "", _
                                 Optional ByVal DefaultResponse As String = "", _
                                 Optional ByVal Multiline As Boolean = False) As String
        If GBL_WPF_MSGBOX_OLDSTYLE Or IsWebProject() Then
            Return InputBox(Prompt, Title, DefaultResponse)
        Else

            Dim MB As New Wpf_Input_Box(Prompt, Title, DefaultResponse, Multiline)
            MB.Topmost = True
            If MB.ShowDialog.GetValueOrDefault() Then
                Return MB.GetTxtInsert
            Else
                Return ""
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the caller's own array unchanged on web runs or when the dialog is cancelled, and
    ''' the dialog's GetTxtInsert result on OK.
    ''' </summary>
    Public Function Wpf_InputBoxMulti(ByVal Header As String, ByVal aIBM() As InputBoxMulti) As InputBoxMulti()
        If IsWebProject() Then
            Return aIBM
        Else
            Dim MB As New Wpf_Input_Box_Multi(Header, aIBM)
            MB.Topmost = True

            If MB.ShowDialog.GetValueOrDefault() Then
                Return MB.GetTxtInsert
            Else
                Return aIBM
            End If
        End If

    End Function

    ''' <summary>
    ''' KeyUp handler attached to every TextBox by the walk but acting only on right-aligned ones.
    ''' In three passes it turns a keypad decimal key into a comma, collapses extra commas into the
    ''' first one, and strips every character except digits, '.', ',' and '-'. sender is late-bound,
    ''' so any control exposing Text, SelectionStart, Select and HorizontalContentAlignment works.
    ''' </summary>
    Public Sub Wpf_TextBox_EventoKeyUp_BLOCNUM_PUNTO(ByVal sender As Object, ByVal e As KeyEventArgs)
        Dim Ritorno As Boolean = True
        If sender.HorizontalContentAlignment = HorizontalAlignment.Right Then
            ' On KeyUp the typed character is already in the text, just before the caret, and it
            ' is replaced with a comma. For example, "12." with the caret at 3 gives Mid(1,2) =
            ' "12" plus "," plus Mid(4) = "", so "12,", and the caret stays at 3. Nothing happens
            ' when the caret is at 0.
            If e.Key = Key.Decimal Then
                Dim position As Integer
                position = sender.SelectionStart
                Dim tt As String
                If position > 0 Then
                    tt = sender.Text
                    tt = Mid(tt, 1, position - 1) + "," + Mid(tt, position + 1)
                    sender.Text = tt
                    sender.Select(position, 0)
                End If
            End If
        End If

        Dim Ritorno2 As Boolean = True
        If sender.HorizontalContentAlignment = HorizontalAlignment.Right Then
            Dim S1 As String
            S1 = sender.Text
            Dim P1, P2 As Integer
            ' With two or more commas, all are removed and one is put back where the first was.
            ' For example, "1,2,3" has P1 = 2 and P2 = 4, is stripped to "123" and rebuilt as "1"
            ' + "," + "23" = "1,23", with the caret just after the comma.
            P1 = InStr(S1, ",")
            P2 = InStr(P1 + 1, S1, ",")
            If P1 > 0 And P2 > 0 Then
                S1 = S1.Replace(",", "")
                S1 = Mid(S1, 1, P1 - 1) + "," + Mid(S1, P1)
                sender.Text = S1
                sender.Select(P1, 0)
            End If
        End If

        ' Whatever was removed, the caret moves back by one. For example, typing a between 1 and 2
        ' gives "1a2" with the caret at 2; the filter gives "12" and the caret returns to 1.
        If sender.HorizontalContentAlignment = HorizontalAlignment.Right Then
            Dim position As Integer
            position = sender.SelectionStart

            Dim S1 As String
            S1 = sender.Text

            Dim S2 As String = ""
            Dim S3 As String
            For i As Integer = 1 To Len(S1)
                S3 = Mid(S1, i, 1)
                Select Case S3
                    Case "1", "2", "3", "4", "5", "6", "7", "8", "9", "0", ".", ",", "-"
                        S2 = S2 + S3
                    Case Else

                End Select
            Next

            If S1 <> S2 Then
                sender.Text = S2
                sender.Select(Math.Max(0, position - 1), 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' For the TextChanged of a numeric TextBox: keeps only digits, '.', ',' and '-', and only the
    ''' first comma, as Wpf_TextBox_EventoKeyUp_BLOCNUM_PUNTO does on KeyUp. E.g. "1a2,3,4" becomes
    ''' "12,34"; the caret moves back by the characters removed.
    ''' </summary>
    Public Sub Wpf_FormattaTextBox_Numerico(ByVal Txt As Controls.TextBox)
        Dim S1 As String = Txt.Text
        Dim S2 As String = ""
        For i As Integer = 1 To Len(S1)
            Select Case Mid(S1, i, 1)
                Case "1", "2", "3", "4", "5", "6", "7", "8", "9", "0", ".", ",", "-"
                    S2 = S2 + Mid(S1, i, 1)
            End Select
        Next
        Dim P1 As Integer = InStr(S2, ",")
        ' Mid(S2, 1, P1) keeps everything up to and including the first comma, and the later
        ' commas are dropped. For example, "1,2,3" gives "1," + "23".
        If P1 > 0 Then S2 = Mid(S2, 1, P1) + Mid(S2, P1 + 1).Replace(",", "")
        If S1 <> S2 Then
            Dim position As Integer = Txt.SelectionStart
            Txt.Text = S2
            Txt.Select(Math.Max(0, position - (Len(S1) - Len(S2))), 0)
        End If
    End Sub

    ''' <summary>
    ''' Returns an Image for an existing file, or Nothing when the file is missing or cannot be
    ''' loaded. A Width or Height of 0 leaves that dimension unset, so the image takes its natural
    ''' size. New Uri(NomeFile) is given no UriKind, so a relative path throws and yields Nothing;
    ''' the button code in this module always builds the full path from APPLICATION_PATH.
    ''' </summary>
    Public Function Wpf_CreaImagine(ByVal NomeFile As String, Optional ByVal Width As Integer = 0, Optional ByVal Height As Integer = 0) As Controls.Image
        Try
            If IO.IOExist(NomeFile) Then
                Dim Img As New Controls.Image
                If Width > 0 Then
                    Img.Width = Width
                End If
                If Height > 0 Then
                    Img.Height = Height
                End If

                Dim bmi As New Media.Imaging.BitmapImage()
                bmi.BeginInit()
                bmi.UriSource = New Uri(NomeFile)
                bmi.EndInit()

                Img.Source = bmi
                Return Img
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Decodes an icon file and returns its first frame, or Nothing when the file is missing or
    ''' decoding fails.
    ''' </summary>
    Public Function Wpf_SetIcon(ByVal NomeFile As String, Optional ByVal ShowMsg As Boolean = False) As ImageSource
        If IO.IOExist(NomeFile) Then
            Try
                Dim ImgIcon As Media.Imaging.IconBitmapDecoder = New Media.Imaging.IconBitmapDecoder(New Uri(NomeFile, UriKind.RelativeOrAbsolute), Media.Imaging.BitmapCreateOptions.None, Media.Imaging.BitmapCacheOption.Default)

                Dim Err As Boolean = False
                Return ImgIcon.Frames(0)

            Catch ex As Exception
                Return Nothing
            End Try
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' BitmapImage decodes any image format WPF supports, not only JPEG. Returns Nothing when the
    ''' file is missing or loading fails.
    ''' </summary>
    Public Function Wpf_SetJpegImage(ByVal NomeFile As String) As ImageSource
        If IO.IOExist(NomeFile) Then
            Try
                Return New Media.Imaging.BitmapImage(New Uri(NomeFile, UriKind.RelativeOrAbsolute))
            Catch ex As Exception
            End Try
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a menu tree from a flat command list and returns TreeViewItem_Base itself, filled in,
    ''' as iNode(0). Index 0 of DRATAVIO_Command is never read, so the array needs at least two elements
    ''' (UBound of 1 or more). With Nothing or a single element the result is Nothing and the base
    ''' node is left untouched.
    ''' </summary>
    Public Function Wpf_TreeView_AddNode( _
                                TreeViewItem_Base As Controls.TreeViewItem, _
                            ByVal DRATAVIO_Command() As Global_AddInModule_Command, _
                            ByVal TestoMenu As String, _
                            ByVal NomeAssembly As String, _
                            ByVal ClassEventHandler As EventHandler, _
                            Optional ExpandNode As Boolean = False, _
                            Optional ForeColor As Brush = Nothing _
                            ) As Controls.TreeViewItem

        Try
            If DRATAVIO_Command Is Nothing Then
                Return Nothing
            End If

            If UBound(DRATAVIO_Command) <= 0 Then
                Return Nothing
            End If

            If ForeColor Is Nothing Then ForeColor = Brushes.Black

            ' iNode(n) is the open node at menu depth n, with iNode(0) the base. A level above 10
            ' indexes past the array outside the inner Try, which makes the whole call return
            ' Nothing.
            Dim iNode(10) As Controls.TreeViewItem

            Dim i As Integer

            ' The base node is used directly as level 0 and its Foreground is overwritten. Levels
            ' 1 to 10 start as fresh, empty items.
            iNode(0) = TreeViewItem_Base
            iNode(0).Foreground = ForeColor
            For i = 1 To UBound(iNode)
                iNode(i) = New System.Windows.Controls.TreeViewItem
                iNode(i).Foreground = ForeColor
            Next

            Dim LastPos(10) As Integer
            Dim AGGIUNTO As Boolean = False
            Dim PrevLevel As Integer = 0
            Dim LastLevel As Integer = 1

            ' Walkthrough with MENU A at level 1, command x at level 2 and command y at level 1. A
            ' becomes iNode(1)'s header, and x is added to iNode(1). At y the level drops from 2
            ' to 1, so iNode(1) is attached to iNode(0) and replaced by a fresh node, then y goes
            ' straight into iNode(0). The base ends with A (holding x) followed by y.
            For i = 1 To UBound(DRATAVIO_Command)
                ' NotAllowed entries are skipped entirely and do not change LastLevel.
                If DRATAVIO_Command(i).NotAllowed = False Then
                    Dim Level As Integer = 1
                    Try
                        Level = DRATAVIO_Command(i).Level
                        ' A level of 0, or one that fails to read, counts as 1.
                        If Level = 0 Then Level = 1
                    Catch ex As Exception
                    End Try

                    ' When the depth drops, each open node from LastLevel-1 down to Level is
                    ' attached to its parent and replaced with a fresh item. For example, going
                    ' from 3 to 1 attaches iNode(2) to iNode(1), then iNode(1) to iNode(0).
                    If LastLevel > Level Then
                        Dim LVP As Integer

                        For LVP = LastLevel - 1 To Level Step -1
                            Try
                                iNode(LVP - 1).Items.Add(iNode(LVP))

                                iNode(LVP) = New System.Windows.Controls.TreeViewItem

                            Catch ex As Exception
                                Dim Err As String = ""
                            End Try
                        Next
                        ' Dropping back to level 1 closes every open submenu, so the AGGIUNTO step
                        ' after the loop has nothing left to attach.
                        If Level = 1 Then AGGIUNTO = False
                    End If

                    Dim TextBlock As New TextBlock()
                    TextBlock.TextWrapping = TextWrapping.Wrap
                    TextBlock.Margin = New System.Windows.Thickness(0, 3, 0, 3)
                    TextBlock.Text = DRATAVIO_Command(i).Description


                    ' A MENU entry only sets the header of iNode(Level); it is attached to its
                    ' parent later, when the depth drops or the list ends. Any other entry is
                    ' added at once to iNode(Level-1), with Tag set to NomeAssembly and the
                    ' command joined by a dot, e.g. Mod and Open give "Mod.Open".
                    If DRATAVIO_Command(i).Command = "MENU" Then
                        iNode(Level).Header = TextBlock
                        iNode(Level).Tag = ""
                        iNode(Level).Foreground = ForeColor
                        AGGIUNTO = True
                    Else
                        Dim Elemento As New System.Windows.Controls.TreeViewItem()

                        Elemento.Header = TextBlock
                        Elemento.Tag = NomeAssembly + "." + DRATAVIO_Command(i).Command

                        Elemento.Foreground = ForeColor

                        iNode(Level - 1).Items.Add(Elemento)
                    End If

                    Dim LVP2 As Integer
                    ' At the last array entry, if it is deeper than level 1, all open nodes from
                    ' Level-1 down to 1 are attached, so the final submenu reaches the base.
                    If i = UBound(DRATAVIO_Command) And Level > 1 Then
                        For LVP2 = Level - 1 To 1 Step -1
                            iNode(LVP2 - 1).Items.Add(iNode(LVP2))
                        Next
                        AGGIUNTO = False
                    End If

                    LastLevel = Level
                End If
            Next

            ' This covers the case the loop's own closing step missed, such as a final entry
            ' skipped as NotAllowed. It runs only if a MENU was opened since the last drop to level 1.
            If AGGIUNTO Then
                If LastLevel > 1 Then
                    Dim LVP As Integer
                    For LVP = LastLevel - 1 To 1 Step -1
                        Try
                            iNode(LVP - 1).Items.Add(iNode(LVP))
                            iNode(LVP) = New System.Windows.Controls.TreeViewItem

                        Catch ex As Exception
                            Dim Err As String = ""
                        End Try
                    Next
                End If
            End If

            Return iNode(0)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Clears both Effect and the older BitmapEffect through late binding. Each is in its own Try,
    ''' so a sender lacking one property still has the other cleared.
    ''' </summary>
    Public Sub Wpf_RefreshEffect(ByVal Sender As Object)
        Try
            Sender.Effect = Nothing
        Catch ex As Exception
        End Try
        Try
            Sender.BitmapEffect = Nothing
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Handler adapters used by the walk. Controls and check boxes get a hand cursor on enter, and
    ''' text boxes the default cursor. On leave, check boxes return to a dark gray shadow and the
    ''' others to the default shadow colour.
    ''' </summary>
    Public Sub Wpf_Handler_MouseEnterControl(sender As Object, e As System.Windows.RoutedEventArgs)
        Wpf_MouseEnterControl(sender, Cursors.Hand, Nothing)
    End Sub
    Public Sub Wpf_Handler_MouseLeaveControl(sender As Object, e As System.Windows.RoutedEventArgs)
        Wpf_MouseLeaveControl(sender, False)
    End Sub

    Public Sub Wpf_Handler_MouseEnterTextBox(sender As Object, e As System.Windows.RoutedEventArgs)
        Wpf_MouseEnterControl(sender)
    End Sub
    Public Sub Wpf_Handler_MouseLeaveTextBox(sender As Object, e As System.Windows.RoutedEventArgs)
        Wpf_MouseLeaveControl(sender, False)
    End Sub

    Public Sub Wpf_Handler_MouseEnterCheckBox(sender As Object, e As System.Windows.RoutedEventArgs)
        Wpf_MouseEnterControl(sender, Cursors.Hand, Nothing)
    End Sub
    Public Sub Wpf_Handler_MouseLeaveCheckBox(sender As Object, e As System.Windows.RoutedEventArgs)
        Wpf_MouseLeaveControl(sender, True)
    End Sub

    ''' <summary>
    ''' A ShadowColor left unset becomes PaleVioletRed in Wpf_MouseEnterControl.
    ''' </summary>
    Public Sub Wpf_MouseEnter_TreeViewItem(sender As Object, Optional ShadowColor As Color = Nothing)
        Wpf_MouseEnterControl(sender, Cursors.Hand, ShadowColor)
    End Sub
    ''' <summary>
    ''' Wpf_MouseLeaveControl may set a gray shadow, and it is cleared right after, so a tree item
    ''' ends with no effect whatever the shadow setting.
    ''' </summary>
    Public Sub Wpf_MouseLeave_TreeViewItem(sender As Object)
        Wpf_MouseLeaveControl(sender, True)
        sender.Effect = Nothing
    End Sub

    ''' <summary>
    ''' Hover highlight: replaces any effect with a drop shadow, PaleVioletRed unless a colour is
    ''' given, and sets the cursor on the sender and its parent; a Nothing cursor restores the
    ''' default. The shadow is set whatever GBL_WPF_SHADOW_ENABLED says, so combo boxes and date
    ''' pickers, which always get these handlers, show it on hover even with shadows off. For combo
    ''' boxes it also rebuilds the tooltip from the current selection.
    ''' </summary>
    Public Sub Wpf_MouseEnterControl(ByVal Sender As Object, Optional ByVal Cursore As Cursor = Nothing, Optional ByVal ShadowColor As Color = Nothing)
        Wpf_RefreshEffect(Sender)

        Try
            Dim myDropShadowEffect As Effects.DropShadowEffect = New DropShadowEffect()
            If ShadowColor = Nothing Then ShadowColor = Colors.PaleVioletRed
            myDropShadowEffect.Color = ShadowColor

            Sender.Effect = myDropShadowEffect

        Catch ex As Exception
        End Try

        Try
            Sender.Cursor = Cursore
            ' Parent is read late-bound. A sender without a usable Parent throws here, after its
            ' own cursor is already set, and the error is caught.
            Sender.Parent.Cursor = Cursore
        Catch ex As Exception
        End Try

        Try
            Dim TT As String = Sender.GetType().ToString()
            Select Case TT
                Case "System.Windows.Controls.ComboBox"
                    Dim CB As ComboBox = CType(Sender, ComboBox)
                    Dim S1 As String = Conv(Sender.ToolTip, VariantType.String)
                    If S1 <> "" Then
                        ' A tooltip starting with the code line was built on an earlier hover. Its
                        ' first two lines, code and description, are dropped, and the lines from
                        ' the third on are kept, as counted by NRigheCampoMemo and read by
                        ' RigaCampoMemo, so repeated hovers do not stack. For example, an original
                        ' tooltip Note becomes a code line, a description line and Note; on the
                        ' next hover Note is recovered and the two lines are rebuilt for the
                        ' current selection.
                        Dim PosCodice As Integer = InStr(S1, Traduci("Codice") & " : ")
                        If PosCodice = 1 Then
                            Dim StrNew As String = ""
                            Dim NR As Integer = NRigheCampoMemo(S1)
                            For i As Integer = 3 To NR
                                StrNew += Conv(RigaCampoMemo(S1, i), VariantType.String, "")
                                If i < NR Then StrNew += vbCrLf
                            Next
                            S1 = StrNew
                        End If
                    End If

                    ' With no usable selection, the tooltip falls back to the remaining text, or
                    ' to Nothing when that is empty.
                    Dim S2 As String = Conv(Wpf_ComboBox_GetCodeDescrValue(Sender), VariantType.String)
                    If S2 = "" Then
                        Sender.ToolTip = Nothing
                        If S1 <> "" Then
                            Sender.ToolTip = S1
                        End If
                    Else
                        Sender.ToolTip = S2
                        If S1 <> "" Then
                            Sender.ToolTip = S2 + vbCrLf + S1
                        End If


                    End If

            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Expects SelectedItem to be a System.Web.UI.WebControls.ListItem. Any other item type, no
    ''' selection or an empty Value gives "". Otherwise it returns two lines: the Traduci result for
    ''' Codice with the Value, then for Descrizione with the Text.
    ''' </summary>
    Public Function Wpf_ComboBox_GetCodeDescrValue(ByVal CBdef As System.Windows.Controls.ComboBox) As String
        Try
            Dim Tmp As System.Web.UI.WebControls.ListItem = CBdef.SelectedItem
            Dim CBSel As String = Conv(Tmp.Value, VariantType.String)
            If CBSel <> "" Then
                Dim Out As String = Traduci("Codice") + " : " + Conv(CBSel, VariantType.String) + vbCrLf
                Out += Traduci("Descrizione") + " : " + Conv(Tmp.Text, VariantType.String)
                Return Out
            End If
        Catch ex As Exception
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Restores the resting look after hover. It sets a drop shadow (dark gray when bShadowGray) if
    ''' shadows are on, or no effect otherwise, and the default cursor on the sender and its parent.
    ''' </summary>
    Public Sub Wpf_MouseLeaveControl(ByVal Sender As Object, Optional ByVal bShadowGray As Boolean = False)
        Wpf_RefreshEffect(Sender)
        Try
            If GBL_WPF_SHADOW_ENABLED Then
                If bShadowGray Then
                    Dim myDropShadowEffect As Effects.DropShadowEffect = New DropShadowEffect()
                    myDropShadowEffect.Color = Colors.DarkGray
                    Sender.Effect = myDropShadowEffect
                Else

                    Dim myDropShadowEffect As Effects.DropShadowEffect = New DropShadowEffect()
                    Sender.Effect = myDropShadowEffect
                End If
            Else
                Sender.Effect = Nothing
            End If


        Catch ex As Exception
        End Try

        Try
            Sender.Cursor = Nothing
            Sender.Parent.Cursor = Nothing
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Opens CollectionManagerWpf modally, owned by WOwner when one is given, after copying the
    ''' arguments into its properties. Returns True only when the dialog result is True.
    ''' </summary>
    Public Function LoadCollectionManagerWpf(Optional ByVal DGM As DataGridManager = Nothing, _
                                          Optional ByVal TypeColl As String = "M", _
                                          Optional ByVal TypeSel As String = "", _
                                          Optional ByVal ClsBiz As DBClass = Nothing, _
                                          Optional ByVal WOwner As System.Windows.Window = Nothing, _
                                          Optional StruttDetail As Object = Nothing _
                                          ) As Boolean

        Dim MB As New CollectionManagerWpf

        If Not WOwner Is Nothing Then
            MB.Owner = WOwner
        End If

        MB.DGM = DGM
        MB.TypeColl = TypeColl
        MB.TypeSel = TypeSel
        MB.ClsBiz = ClsBiz
        MB.StruttDetail = StruttDetail

        If MB.ShowDialog.GetValueOrDefault() Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Builds a registry value name from the table and collection type, with Conv applied to each.
    ''' For example, ART and M give CollectionManager_ART_M.
    ''' </summary>
    Public Function GetRegistryKey_CollectionManager(ByVal wTable As String, ByVal wTypeColl As String) As String
        Dim wRegistryKey As String = ""

        wRegistryKey = "CollectionManager_" + Conv(wTable, VariantType.String)
        wRegistryKey += "_" + Conv(wTypeColl, VariantType.String)
        Return wRegistryKey

    End Function

    ''' <summary>
    ''' Opens CreaComandoSQLWpf modally with iCSQL pre-filled, and returns its ComandoSQLOut on a
    ''' True result or "" otherwise.
    ''' </summary>
    Public Function LoadCreaComandoSQLWpf(Optional ByVal ClsBiz As DBClass = Nothing, _
                                          Optional ByVal WOwner As System.Windows.Window = Nothing, _
                                          Optional ByVal iCSQL As String = "") As String

        Dim MB As New CreaComandoSQLWpf

        If Not WOwner Is Nothing Then
            MB.Owner = WOwner
        End If

        MB.TxtCSQL.Text = iCSQL
        MB.ClsBiz = ClsBiz

        If MB.ShowDialog.GetValueOrDefault() Then
            Return MB.ComandoSQLOut
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Reads Title late-bound and climbs through Parent until an object has one. An element without
    ''' Title throws a missing-member error, which triggers the climb. Reaching Nothing gives "".
    ''' </summary>
    Public Function GetWindowTitle(ByVal WControl As Object) As String
        Dim Ritorno As String = ""
        If WControl Is Nothing Then
            Return ""
        End If

        Try
            Ritorno = WControl.Title
            Return Ritorno
        Catch ex As Exception
            Return GetWindowTitle(WControl.Parent)
        End Try
    End Function

    ''' <summary>
    ''' Climbs through Parent until it reaches an object whose ToString starts with neither
    ''' System.Windows.Controls nor ClsB_BaseUC.UCWPF_ and which has a Title, then casts it to
    ''' Window. WPF controls' ToString begins with their full type name, so panels, borders and
    ''' inputs are all climbed past. An object with a Title that is not a Window throws on the cast,
    ''' and the climb continues from its parent.
    ''' </summary>
    Public Function GetWindow(ByVal WControl As Object) As System.Windows.Window
        Dim Ritorno As String = ""
        If WControl Is Nothing Then
            Return Nothing
        End If

        Try
            Select Case Mid(WControl.ToString(), 1, 23)
                Case "System.Windows.Controls"
                    Return GetWindow(WControl.Parent)

            End Select
            Select Case Mid(WControl.ToString(), 1, 18)
                Case "ClsB_BaseUC.UCWPF_"
                    Return GetWindow(WControl.Parent)
            End Select

            Ritorno = WControl.Title
            Return CType(WControl, Window)
        Catch ex As Exception
            Return GetWindow(WControl.Parent)
        End Try
    End Function
    ''' <summary>
    ''' An empty property name sorts the items by their own value. Each call adds another
    ''' SortDescription to the view.
    ''' </summary>
    Public Sub Wpf_ListBox_Sort(ByVal ListBox1 As ListBox)
        ListBox1.Items.SortDescriptions.Add(New ComponentModel.SortDescription("", ComponentModel.ListSortDirection.Ascending))
    End Sub

    Public Sub TextBox_SelectAll(ByVal TB As TextBox)
        TB.SelectAll()
    End Sub
    ''' <summary>
    ''' Shows Msg in a tooltip, yellow unless wBackcolor is given, below ControlloRiferimento, then
    ''' calls Wait(WaitSecond) before closing it. The tooltip stays open for as long as that call
    ''' takes, and the caller does not continue until then.
    ''' </summary>
    Public Sub MessaggioToolTop(ByVal Msg As String, Optional ByVal WaitSecond As Integer = 3, Optional ByVal ControlloRiferimento As UIElement = Nothing, _
                                Optional ByVal OffSetX As Integer = 0, Optional ByVal OffSetY As Integer = 0, _
                                Optional ByVal wBackcolor As Brush = Nothing)
        If wBackcolor Is Nothing Then wBackcolor = Brushes.Yellow
        Dim ToolTipS As ToolTip = New ToolTip()
        ToolTipS.Content = Msg
        ToolTipS.Background = wBackcolor

        If Not ControlloRiferimento Is Nothing Then
            ToolTipS.PlacementTarget = ControlloRiferimento
        End If
        ToolTipS.VerticalOffset = OffSetY
        ToolTipS.HorizontalOffset = OffSetX
        ToolTipS.Placement = Controls.Primitives.PlacementMode.Bottom
        ToolTipS.IsOpen = True

        Form.DoEvents()

        Wait(WaitSecond)

        ToolTipS.IsOpen = False

    End Sub

    ''' <summary>
    ''' Concatenates the pages of pdfFiles, in array order, into outputFileName and returns True on
    ''' success. Fewer than two files creates nothing and returns False, as does any error. The
    ''' Finally block closes the document, the current reader and the stream in every case, so an
    ''' error part-way can leave a partial output file.
    ''' </summary>
    Public Function MergePdfFiles(ByVal pdfFiles As String(), ByVal outputFileName As String) As Boolean

        Dim Ritorno As Boolean = False

        Dim fileCount As Integer = 0
        Dim file As Integer = 0
        Dim sourceReader As iTextSharp.text.pdf.PdfReader = Nothing
        Dim doc As iTextSharp.text.Document = Nothing
        Dim outStream As System.IO.FileStream = Nothing

        Try
            fileCount = pdfFiles.Length

            If (fileCount > 1) Then ' There are at least 2 files to merge.
                ' Create the reader for the first file.
                Dim fileName As String = pdfFiles(file)
                sourceReader = New iTextSharp.text.pdf.PdfReader(fileName)
                Dim pageCountingSourceFile As Integer = sourceReader.NumberOfPages

                ' Create a document (size of 1st page of 1st file is document size).
                doc = New iTextSharp.text.Document( _
                    sourceReader.GetPageSizeWithRotation(1), 18.0F, 18.0F, 18.0F, 18.0F)

                ' Create a writer (to write the document to disk).
                outStream = New System.IO.FileStream(outputFileName, System.IO.FileMode.Create)
                Dim pdfWriter As iTextSharp.text.pdf.PdfWriter = iTextSharp.text.pdf.PdfWriter.GetInstance( _
                    doc, outStream)

                ' Open the document.
                doc.Open()

                Dim cb As iTextSharp.text.pdf.PdfContentByte = pdfWriter.DirectContent

                ' Loop through files to write all its pages to disk until all pages of all docs are written to disk.
                Do Until file >= fileCount

                    ' Loop through current file, getting the pages and adding to page stack of current document.
                    Dim page As Integer = 0

                    ' Reader pages are 1-based; page is incremented before use, so pages 1 to
                    ' NumberOfPages are copied.
                    Do Until (page >= pageCountingSourceFile)
                        page = (page + 1)

                        ' Add the page to the document.
                        doc.SetPageSize(sourceReader.GetPageSizeWithRotation(page))
                        ' SetPageSize comes before NewPage because the new page takes the size set
                        ' at that moment, so each output page matches its source page's rotated
                        ' size.
                        doc.NewPage()

                        Dim importedPage As iTextSharp.text.pdf.PdfImportedPage = _
                            pdfWriter.GetImportedPage(sourceReader, page)

                        ' The imported page is placed unrotated, so rotation is applied through
                        ' the transform. For 90 degrees the matrix is (0,-1,1,0), shifted up by
                        ' the page height; for 270 it is (0,1,-1,0), shifted right by the width;
                        ' any other rotation is copied as is.
                        Dim pageRotation As Integer = sourceReader.GetPageRotation(page)

                        If (pageRotation = 90) Then
                            cb.AddTemplate(importedPage, 0.0F, -1.0F, 1.0F, 0.0F, 0.0F, sourceReader.GetPageSizeWithRotation(page).Height)
                            ' + 60 is needed to re-center text on page properly when rotating 90 degrees
                        ElseIf (pageRotation = 270) Then
                            cb.AddTemplate(importedPage, 0.0F, 1.0F, -1.0F, 0.0F, sourceReader.GetPageSizeWithRotation(page).Width + 60.0F, -30.0F)
                        Else
                            cb.AddTemplate(importedPage, 1.0F, 0, 0, 1.0F, 0, 0)
                        End If

                        ' Keep looping until number of pages in current file are added to output.
                    Loop

                    ' continue opening the next file (if any)
                    file = (file + 1)

                    ' The next reader is opened only while files remain, so after the last file
                    ' sourceReader still holds the last reader for Finally to close.
                    If (file < fileCount) Then
                        ' Create the reader for the next file.
                        fileName = pdfFiles(file)
                        ' FreeReader makes the writer write out the data it still needs from this
                        ' reader, before the reader is closed and replaced.
                        pdfWriter.FreeReader(sourceReader)
                        sourceReader.Close()
                        sourceReader = Nothing
                        sourceReader = New iTextSharp.text.pdf.PdfReader(fileName)
                        pageCountingSourceFile = sourceReader.NumberOfPages
                    End If

                    ' Keep looping until all pages for all pdf files are added to output.
                Loop
                ' Close the document.
                doc.Close()
                Ritorno = True
            End If
        Catch ex As Exception
            Return False
        Finally
            If doc IsNot Nothing AndAlso doc.IsOpen() Then
                Try
                    doc.Close()
                Catch ex As Exception
                End Try
            End If
            If sourceReader IsNot Nothing Then sourceReader.Close()
            If outStream IsNot Nothing Then outStream.Close()
        End Try
        Return Ritorno
    End Function

End Module
