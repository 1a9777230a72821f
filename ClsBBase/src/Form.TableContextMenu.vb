' Maps file extensions to MIME content types, clears cached table lookups, and attaches WPF
' context menus to combo boxes that are bound to a table or filled from a memo list. Combo menus
' are built only when APPLICATION_LINKTABLE_BTNMANAGER_ENABLED is set, and their click handlers
' capture the combo and table name. Those handlers open management forms, show the selected value,
' or find an item by a typed code. Cache clearing uses GBL_KEYWORDS_COLLECTIONTABLE to decide
' which entries to remove from GBL_COMBOSAVED and GBL_LEGGITABELLA_COLLECTION, read from the
' Session in web projects and from module globals otherwise.
Imports System.Web
Imports ClsB_Base.Global

Partial Public Module Form
    '-------INIZIO AREA GESTIONE FORM --------------
    '-----------------------------------------------

    Public Function WebGetContentType(ByVal ExtensionTypeStream As String) As String

        Try
            ' A leading dot is stripped and the rest uppercased, so ".pdf", "pdf" and "PDF" all
            ' reach the "PDF" case.
            Select Case UCase(If(Left(ExtensionTypeStream, 1) = ".", Mid(ExtensionTypeStream, 2), ExtensionTypeStream))
                Case "DOC", "RTF"
                    WebGetContentType = "application/msword"
                Case "XLS"
                    WebGetContentType = "application/vnd.ms-excel"
                Case "PDF"
                    WebGetContentType = "application/pdf"
                ' Plain text (TXT) is also reported as "Text/HTML".
                Case "HTM", "HTML", "ASP", "ASPX", "TXT"
                    WebGetContentType = "Text/HTML"
                Case "ZIP"
                    WebGetContentType = "application/octet-stream"
                Case "FD"
                    WebGetContentType = "application/force-download"

                ' Unlisted extensions are looked up in the registry, which needs the leading dot,
                ' so "png" becomes ".png" and the key's "Content Type" value is read, with
                ' "application/octet-stream" used when that value is absent.
                Case Else
                    Dim KeyName As String = ExtensionTypeStream
                    If Left(KeyName, 1) <> "." Then KeyName = "." & KeyName
                    ' OpenSubKey returns Nothing for an unknown extension, so GetValue then throws
                    ' and the Catch below returns "Text/HTML".
                    Using RegKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(KeyName)
                        WebGetContentType = CStr(RegKey.GetValue("Content Type", "application/octet-stream"))
                    End Using

            End Select
            'Gestione SubSkey
        Catch ex As Exception
            ' Any failure, including registry access errors, falls back to "Text/HTML".
            WebGetContentType = "Text/HTML"
        End Try

    End Function


    '---------PROPR STANDARD FORM FORM-------------------------

    Public Sub SetListBox_Table(ByVal CB As Object, ByVal TABNAME As String, ByVal TABFIELD As String, Optional ByVal TABCODFIELD As String = "", Optional ByVal GROUPBY As Boolean = False, Optional ByVal LinkIsStoredProcedure As Boolean = False, Optional ByVal LinkStoredParameters() As StoredProcedureParameters = Nothing, Optional ByVal NOT_USED As Object = Nothing, Optional ByVal CN As Object = Nothing, Optional ByVal ORDERBY As String = "", Optional ByVal sWHERE As String = "")
        '***************ROUTINE CREATA PER GESTIRE COMBO BOX E CHECK BOX COLLEGATI A TABELLA
        SetComboBox_Table(CB, TABNAME, TABFIELD, TABCODFIELD, GROUPBY, LinkIsStoredProcedure, LinkStoredParameters, 0, CN, ORDERBY, sWHERE, Nothing, True)
    End Sub

    ''' <summary>
    ''' An empty SoloTabella clears all three caches. Otherwise only cached entries whose keyword
    ''' contains SoloTabella anywhere are removed, so a name that is a substring of other table
    ''' names also removes their entries.
    ''' </summary>
    Public Sub Pulisci_Variable_CollectionTable(Optional SoloTabella As String = "")
        Dim K As String
        Dim Ss As String
        Dim nLineHit As Integer
        Dim KS As String

        Try
            If IsWebProject() Then
                If SoloTabella = "" Then
                    ClearCollection(HttpContext.Current.Session("GBL_KEYWORDS_COLLECTIONTABLE"))
                    ClearCollection(HttpContext.Current.Session("GBL_COMBOSAVED"))
                    ClearCollection(HttpContext.Current.Session("GBL_LEGGITABELLA_COLLECTION"))
                    ' Exit Sub is used here, so the web branch ends without reaching the desktop
                    ' branch.
                    Exit Sub
                Else
                    ' Each keyword holds a two-character kind, one skipped character and, from
                    ' position 4 on, the key in the target collection. For example, a keyword
                    ' whose first two characters are "CS" removes the key taken from position 4 on
                    ' out of GBL_COMBOSAVED. The keywords themselves stay in the keyword
                    ' collection.
                    For Each KS In HttpContext.Current.Session("GBL_KEYWORDS_COLLECTIONTABLE")
                        ' A per-item Try lets a missing key or a non-collection session value skip
                        ' that keyword without stopping the loop.
                        Try
                            nLineHit = InStr(KS, SoloTabella)
                            If nLineHit > 0 Then
                                Ss = Mid(KS, 1, 2)
                                K = Mid(KS, 4)
                                Select Case Ss
                                    Case "CS"
                                        'Remove dalla collection dell'eventuale form CBSET associata
                                        HttpContext.Current.Session("GBL_COMBOSAVED").Remove(K)
                                    Case "LT"
                                        HttpContext.Current.Session("GBL_LEGGITABELLA_COLLECTION").Remove(K)
                                End Select
                            End If
                        Catch ex As Exception

                        End Try
                    Next
                End If
            Else
                ' In a web service, nothing is cleared.
                If IsWebService() Then Exit Sub
                If SoloTabella = "" Then
                    ClearCollection(GBL_KEYWORDS_COLLECTIONTABLE)
                    ClearCollection(GBL_COMBOSAVED)
                    ClearCollection(GBL_LEGGITABELLA_COLLECTION)
                Else
                    'Cancella Solo le KEywords di una singola tabella

                    For Each KS In GBL_KEYWORDS_COLLECTIONTABLE
                        Try
                            nLineHit = InStr(KS, SoloTabella)
                            If nLineHit > 0 Then
                                Ss = Mid(KS, 1, 2)
                                K = Mid(KS, 4)
                                Select Case Ss
                                    Case "CS"
                                        'Remove dalla collection dell'eventuale form CBSET associata
                                        GBL_COMBOSAVED.Remove(K)
                                    Case "LT"
                                        GBL_LEGGITABELLA_COLLECTION.Remove(K)
                                End Select
                            End If
                        Catch ex As Exception

                        End Try
                    Next
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Each Click lambda captures this CB and TABNAME, so every combo's menu acts on its own
    ''' control and table.
    ''' </summary>
    Private Sub SetComboBox_Table_ContextMenu(ByVal CB As Object, ByVal TABNAME As String)
        'MODIFICARE ANCHE NEL DA2k ( Sub listsetFOrm-Context_menu)
        Try
            '**************GESTIONE MENU****************
            If APPLICATION_LINKTABLE_BTNMANAGER_ENABLED Then
                Dim MM As System.Windows.Controls.ContextMenu = New System.Windows.Controls.ContextMenu
                Dim M1 As System.Windows.Controls.MenuItem = New System.Windows.Controls.MenuItem
                M1.Header = Traduci("Inserisci Codice", GlobalLanguage.Unknown, True, True, False)
                ' The combo, not the menu item, is passed as the handler's sender argument.
                AddHandler M1.Click, Sub(sender, e) SetComboBox_Table_ContextMenu_InsertCodice(CB, TABNAME)
                MM.Items.Add(M1)
                Dim M2 As System.Windows.Controls.MenuItem = New System.Windows.Controls.MenuItem
                M2.Header = Traduci("Gestione Tabella", GlobalLanguage.Unknown, True, True, False)
                AddHandler M2.Click, Sub(sender, e) SetComboBox_Table_ContextMenu_TABE00(CB, TABNAME)
                MM.Items.Add(M2)

                ' CB is late-bound, so a control without a ContextMenu property throws here, and
                ' the error is swallowed, leaving no menu.
                CB.ContextMenu = MM
            End If
        Catch ex As Exception
            Dim aa = ""
        End Try

    End Sub
    ''' <summary>
    ''' The management form is chosen by table name. Opening the form sits outside the Try, so its
    ''' errors reach the caller.
    ''' </summary>
    Public Sub SetComboBox_Table_ContextMenu_TABE00(ByVal sender As Object, ByVal TABNAME As String)
        Select Case TABNAME
            Case "AN_ANAG"
                StartFormFromAssembly("RentaRen.DLL", "ANAG11_WPF", TABNAME)
            Case "TA_ASSENZE", "TA_QUAL", "TA_OROLOGIO", "TU_TURNI", "TA_RUOLO", "CV_COMPET", "CV_DIPLOMA", "CV_LAUREA", "CV_VALLING"
                StartFormFromAssembly("ObsaTor.DLL", "PRES99", TABNAME)
            Case Else
                StartFormFromAssembly("RentaRen.DLL", "TABE00_WPF", TABNAME)
        End Select
        Try
            ' If sender is not a WPF ComboBox, the cast throws and the reload step is skipped
            ' silently.
            Dim CB As System.Windows.Controls.ComboBox = CType(sender, System.Windows.Controls.ComboBox)
            Dim A$ = Conv(GlobalF35.Wpf_ComboBox_GetCodeDescrValue(CType(sender, System.Windows.Controls.ComboBox)), VariantType.String, "")
            ' When the combo has no selected code, the assembly is asked to refill it through a
            ' member named "SetComboBox" plus the table name, for example "SetComboBoxTA_QUAL".
            If A$ = "" Then
                DoSomethingFromAssembly("RentaRen.DLL", "SetComboBox" & TABNAME, sender)
            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' This shows the selected code/description value, or a selection hint when it is empty.
    ''' </summary>
    Public Sub SetComboBox_Table_ContextMenu_Valore(ByVal sender As Object, ByVal TABNAME As String)

        Try
            Dim CB As System.Windows.Controls.ComboBox = CType(sender, System.Windows.Controls.ComboBox)
            Dim A$ = Conv(GlobalF35.Wpf_ComboBox_GetCodeDescrValue(CType(sender, System.Windows.Controls.ComboBox)), VariantType.String, "")
            If A$ = "" Then
                Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )", "", True, False, False)
                Exit Sub
            Else
                Messaggio(A$, "", True, False, False)
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' An empty or cancelled input does nothing.
    ''' </summary>
    Public Sub SetComboBox_Table_ContextMenu_InsertCodice(ByVal sender As Object, ByVal TABNAME As String)
        Dim Key As String = GlobalF35.Wpf_InputBox("Inserire il codice", "", "", False)
        If Key <> "" Then
            Try
                Dim CB As System.Windows.Controls.ComboBox = CType(sender, System.Windows.Controls.ComboBox)
                Dim FoundC = False
                Dim K As Integer
                ' Index 0 is skipped. In lists filled by SetComboBox_LoadFromGblLista, that index
                ' is the blank entry. The match is case-insensitive and stops at the first hit.
                For K = 1 To CB.Items.Count - 1
                    If UCase(Conv(CB.Items(K).value, VariantType.String, "")) = UCase(Conv(Key, VariantType.String, "")) Then
                        ' Setting Text to the matching item's text makes that item the shown
                        ' selection. Items are read late-bound through value and text.
                        CB.Text = CB.Items(K).text
                        FoundC = True
                        Exit For
                    End If
                Next
                If FoundC = False Then
                    Messaggio("Nessuna registrazione trovata", "", True, False, False)
                    Exit Sub
                End If

            Catch ex As Exception
                ' If the combo cannot be scanned, for example because sender is not a ComboBox or
                ' its items lack value/text, the typed key is handed to BindControl in input mode
                ' instead.
                BindControl(GlobalIOMode.Input, Key, sender, 99, "", "")
            End Try
        End If
    End Sub
    ''' <summary>
    ''' This offers a single "Gestione Liste" entry, used by combos filled from a memo list.
    ''' </summary>
    Public Sub SetComboBox_Table_ContextMenu2(ByVal CB) 'Usate in FORM
        'MODIFICARE ANCHE NEL DA2k ( Sub listsetFOrm-Context_menu)
        Try
            '**************GESTIONE MENU****************
            If APPLICATION_LINKTABLE_BTNMANAGER_ENABLED Then
                Dim MM As System.Windows.Controls.ContextMenu = New System.Windows.Controls.ContextMenu
                Dim M1 As System.Windows.Controls.MenuItem = New System.Windows.Controls.MenuItem
                M1.Header = Traduci("Gestione Liste", GlobalLanguage.Unknown, True, True, False)
                AddHandler M1.Click, Sub(sender, e) SetComboBox_Table_ContextMenu_UTIL02(CB)
                MM.Items.Add(M1)

                CB.ContextMenu = MM
            End If
        Catch ex As Exception
            Dim aa = ""
        End Try

    End Sub

    ''' <summary>
    ''' sender is not used, and the list-management program always opens with "*TABLISTE*".
    ''' </summary>
    Public Sub SetComboBox_Table_ContextMenu_UTIL02(ByVal sender As Object)
        Const pgm As String = "UTIL02"
        StartFormFromAssembly("AlriNo.exe", pgm, "*TABLISTE*")
    End Sub

    ''' <summary>
    ''' The menu is attached only outside web projects and only when the control's runtime type name
    ''' is exactly the WPF ComboBox.
    ''' </summary>
    Public Sub SetComboBox_LoadFromGblLista(ByVal CB As Object, ByVal ElencoVoci As String, Optional ByVal MaxCar As Integer = 0)
        Dim nMaxRiga As Integer
        Dim nRiga As Integer

        Try
            If IsWebProject() = False Then
                Dim nameC As String = CB.GetType.ToString
                Select Case nameC
                    Case "System.Windows.Controls.ComboBox"
                        SetComboBox_Table_ContextMenu2(CB)
                    Case Else

                End Select
            End If
        Catch ex As Exception

        End Try

        ' Clearing and filling sit outside the Try, so a CB without Items fails to the caller.
        CB.Items.Clear()
        ' A blank first entry is always added, so the user can choose no value.
        SetComboBox_AddValue(CB, "", "")

        ' Memo rows are numbered from 1. Each row becomes both value and text, after optional
        ' truncation. For example, with MaxCar 3, "ABCDE" becomes "ABC".
        nMaxRiga = NRigheCampoMemo(ElencoVoci)
        For nRiga = 1 To nMaxRiga
            Dim s As String = Conv(RigaCampoMemo(ElencoVoci, nRiga), VariantType.String, "")
            If MaxCar > 0 Then
                s = Mid(s, 1, MaxCar)
            End If
            ' Empty rows are skipped. Rows that become equal after truncation are each added,
            ' giving duplicate entries.
            If Conv(s, VariantType.String, "") <> "" Then
                SetComboBox_AddValue(CB, s, s)
            End If
        Next
    End Sub
    '---------FINE PROPR FORM-------------------------

End Module
