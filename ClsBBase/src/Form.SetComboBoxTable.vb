' Fills combo boxes, list boxes and check-box lists on web, WPF or WinForms screens from a table
' query, a stored procedure or a list of items from the caller. It reaches each control only
' through late binding, choosing a branch by its runtime type name. SetComboBox_Table first tries
' to reuse items saved under a key built from its arguments. On the desktop these live in
' GBL_COMBOSAVED, on the web in the session, and for a WPF combo box or a web drop-down list a hit
' returns early. Otherwise it runs the query through DBReader, adds one ListItem per row that has
' text, and saves a copy of the filled items under the same key for later calls. Most steps sit in
' Try blocks with empty Catch clauses, so a step that fails is skipped without being reported.
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Web
Imports System.Drawing.Printing
Imports System.Data.SqlTypes

Imports ClsB_Base.Database

Partial Public Module Form


    ''' <summary>
    ''' CB is late bound: the branch taken depends on CB.GetType.ToString, and any type not named
    ''' below is treated as a WinForms combo box. TABNAME is a table, or a procedure name when
    ''' LinkIsStoredProcedure is set, and an empty TABNAME loads cExternalListItem instead. sWHERE
    ''' is pasted into the query as written, so it must carry its own WHERE keyword.
    ''' </summary>
    Public Sub SetComboBox_Table(ByVal CB As Object, ByVal TABNAME As String, ByVal TABFIELD As String, Optional ByVal TABCODFIELD As String = "", Optional ByVal GROUPBY As Boolean = False,
                                 Optional ByVal LinkIsStoredProcedure As Boolean = False, Optional ByVal LinkStoredParameters() As StoredProcedureParameters = Nothing,
                                 Optional ByVal MAXCAR As Integer = 0, Optional ByVal CN As Object = Nothing, Optional ByVal ORDERBY As String = "", Optional ByVal sWHERE As String = "", Optional ByRef cExternalListItem As Collection = Nothing, Optional ByVal bTracciaErrori As Boolean = True)
        Dim cr As System.Collections.IEnumerator
        Dim sKEY As String, I As Integer, K As String, vFLD() As String
        'cerco la collection e la istanzio come control

        Try
            If IsWebProject() Then
            Else
                ' Only a WPF combo box gets the context menu; the empty Catch keeps a failure
                ' there from stopping the load.
                Select Case CB.GetType.ToString
                    Case "System.Windows.Controls.ComboBox"
                        SetComboBox_Table_ContextMenu(CB, TABNAME)
                End Select
            End If

        Catch ex As Exception
        End Try

        'WEB/WPF/WINFORM
        sKEY = TABNAME & sWHERE & "|" & TABFIELD & "|" & TABCODFIELD & "|" & MAXCAR
        ' The key joins TABNAME, sWHERE, the fields and MAXCAR, so the same table with another
        ' filter, fields or length limit is loaded and saved apart.
        Try
            If IsWebProject() Then
                'WEB
            Else
                'XP E WPF
                If GBL_COMBOSAVED.Item(sKEY) IsNot Nothing Then
                    Select Case CB.GetType.ToString
                        ' A check-box list or WinForms list box is only cleared here and never
                        ' restored from a saved copy, so it always reloads from the database.
                        Case "System.Web.UI.WebControls.CheckBoxList"
                            CB.Items.Clear()

                        Case "System.Windows.Forms.ListBox"
                            CB.Items.Clear()

                        Case "System.Windows.Controls.ComboBox"
                            'ho già la combo
                            Dim cmb_saved As System.Windows.Controls.ComboBox
                            cmb_saved = Nothing
                            cmb_saved = GBL_COMBOSAVED.Item(sKEY)
                            ' An empty saved copy does not count as a hit, so the control is
                            ' loaded again.
                            If cmb_saved.Items.Count > 0 Then
                                'RESETTO LA COMBO EVENTUALMENTE PASSATA ALLA FUNZIONE DI CARICAMENTO
                                CB.Items.CLEAR()
                                'AGGIUNGO UN VALORE VUOTO
                                CB.Items.ADD("")
                                ' Index 0 of the saved copy is the blank entry added during the
                                ' fill, so copying starts at 1 after a new blank. A saved list of
                                ' 3 entries gives a blank plus 2 restored items, and Exit Sub then
                                ' skips the query entirely.
                                For I = 1 To cmb_saved.Items.Count - 1
                                    CB.Items.Add(cmb_saved.Items.Item(I))
                                Next
                                Exit Sub
                            End If
                    End Select

                End If

            End If

        Catch ex As Exception
        End Try

        'WEB
        Try
            If IsWebProject() Then
                ' If the session holds no GBL_COMBOSAVED collection yet, indexing it raises an
                ' error that the Catch swallows, which leads to a fresh load.
                If System.Web.HttpContext.Current.Session("GBL_COMBOSAVED")(sKEY) IsNot Nothing Then
                    Select Case CB.GetType.ToString
                        Case "System.Web.UI.WebControls.CheckBoxList"
                            CB.Items.Clear()

                        Case "System.Web.UI.WebControls.DropDownList"
                            'ho già la combo
                            Dim dd_saved As System.Web.UI.WebControls.DropDownList
                            dd_saved = Nothing
                            dd_saved = System.Web.HttpContext.Current.Session("GBL_COMBOSAVED")(sKEY)
                            If dd_saved.Items.Count > 0 Then
                                'RESETTO LA COMBO EVENTUALMENTE PASSATA ALLA FUNZIONE DI CARICAMENTO
                                CB.Items.CLEAR()
                                'AGGIUNGO UN VALORE VUOTO
                                CB.Items.ADD("")
                                For I = 1 To dd_saved.Items.Count - 1
                                    CB.Items.Add(dd_saved.Items(I))
                                Next
                                ' Unlike the desktop path, the web list also gets its blank entry
                                ' selected before returning.
                                CB.SelectedIndex = 0
                                Exit Sub
                            End If
                    End Select

                End If

            End If

        Catch ex As Exception
            Dim k2 As String = ""

        End Try


        ReDim vFLD(99)
        Try
            Dim DB As DBReader
            Dim TXT As String
            Dim CODE As String
            Dim VAL As String
            Dim CMB_HasEmpty As Boolean
            Dim LST_HasEmpty As Boolean
            Dim vTMP As String

            '*******************************************************************
            'carico prima l'array
            If InStr(TABFIELD, ";") > 0 Then
                K = TABFIELD
                ' With "NAME;CITY;ZIP" TABFIELD becomes NAME, vFLD(1)="CITY" and vFLD(2)="ZIP", the
                ' query reads all three, and the shown text becomes "Rossi Milano 20100". Slot 0 is
                ' unused, so there is room for 99 extra fields.
                TABFIELD = CampoMemoRigaColonna(K, 1, 1, ";")
                ' The loop stops at the first empty piece, so "A;;B" keeps only A and drops every
                ' field after the doubled separator.
                For I = 1 To UBound(vFLD)
                    vFLD(I) = CampoMemoRigaColonna(K, 1, I + 1, ";")
                    If vFLD(I) = "" Then
                        Exit For
                    End If
                Next

            End If
            '*******************************************************************

            CMB_HasEmpty = False
            LST_HasEmpty = False
            ' The control is emptied first. Every type except the check-box list and the WinForms
            ' list box starts with a blank entry, and the restore paths above rely on it being at
            ' index 0.
            Select Case CB.GetType.ToString
                Case "System.Web.UI.WebControls.CheckBoxList"
                    CB.Items.Clear()

                Case "System.Web.UI.WebControls.DropDownList"
                    CB.Items.Clear()
                    CB.Items.Add("")

                Case "System.Windows.Forms.ListBox"
                    LST_HasEmpty = True
                    CB.Items.Clear()

                Case "System.Windows.Controls.ComboBox"
                    CMB_HasEmpty = True
                    CB.Items.Clear()
                    CB.Items.Add("")

                ' Any other type is taken as a WinForms combo box. Forcing DropDownList style
                ' stops typed-in text, and a control without that property simply skips the
                ' setting.
                Case Else
                    CMB_HasEmpty = True
                    Try
                        CB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
                    Catch ex As Exception

                    End Try

                    CB.Items.Clear()
                    CB.Items.Add("")
            End Select

            If TABNAME <> "" Then
                '*********************************
                If LinkIsStoredProcedure = False Then
                    'INDIVIDUO COSA CERCARE
                    'NEL CASO DI TABFIELD CON PIU' CAMPI SCONPONPENDO LA STRINGA
                    vTMP = TABFIELD
                    ' Example: TABFIELD "NAME", vFLD(1) "CITY" and TABCODFIELD "ID" give the
                    ' select list "NAME, CITY, ID".
                    For I = 1 To UBound(vFLD)
                        If vFLD(I) = "" Then
                            Exit For
                        End If
                        vTMP = vTMP & ", " & vFLD(I)
                    Next
                    If TABCODFIELD <> "" And GROUPBY = False Then
                        vTMP = vTMP & ", " & TABCODFIELD
                    End If

                    'costruisco la select
                    K = "select " & vTMP & " from " & TABNAME
                    If sWHERE <> "" Then
                        K = "select " & vTMP & " from " & TABNAME & " " & sWHERE & " "

                    End If
                    If GROUPBY = True Then
                        ' Grouping selects only the shown fields, so each text appears once and the code
                        ' column is not read.
                        K = "select " & vTMP & " from " & TABNAME & " " & sWHERE & " group by " & vTMP & " "
                    End If

                    ' ORDERBY defaults to the main display field, which after the ';' split no
                    ' longer includes the extra fields.
                    If Conv(ORDERBY, VariantType.String, "") = "" Then
                        ORDERBY = TABFIELD
                    End If

                    ' With TABNAME "CLIENTS", sWHERE "where ACTIVE=1" and no ORDERBY, K ends as
                    ' "select NAME, CITY, ID from CLIENTS where ACTIVE=1  ORDER by NAME ".
                    K = K & " ORDER by " & ORDERBY & " "

                Else
                    ' For a stored procedure, TABNAME is the procedure name itself, and the rows
                    ' it returns must still hold TABFIELD and, if given, TABCODFIELD.
                    K = TABNAME
                End If

                DB = New DBReader(Nothing, CN, K, LinkIsStoredProcedure, LinkStoredParameters, bTracciaErrori)
                ' The Finally closes the reader even when reading a row raises.
                Try

                Do While DB.Read
                    ' Rows whose display field is empty or null are skipped, so they never become
                    ' items.
                    If Conv(DB.FieldValue(TABFIELD), VariantType.String, "") <> "" Then
                        TXT = Conv(DB.FieldValue(TABFIELD), VariantType.String, "")
                        ' A comma in TABFIELD, as in "COLOR,SHAPE", shows both fields joined by a
                        ' space, for example "Red Square".
                        I = InStr(TABFIELD, ",")
                        If I > 0 Then
                            Dim F1 As String, F2 As String, fl() As String
                            F1 = Mid(TABFIELD, 1, I - 1)
                            F2 = Mid(TABFIELD, I + 1)
                            TXT = Conv(DB.FieldValue(F1) + " " + DB.FieldValue(F2), VariantType.String, "")
                        End If
                        ' MAXCAR trims only the main text: with MAXCAR 5, "Marketing" becomes
                        ' "Marke", while the extra fields added below stay whole.
                        If MAXCAR <> 0 Then
                            TXT = Mid(TXT, 1, MAXCAR)
                        End If
                        VAL = TXT
                        If TABCODFIELD <> "" And CMB_HasEmpty = True And GROUPBY = False Then
                            VAL = VAL + " {'" + Conv(DB.FieldValue(TABCODFIELD), VariantType.String, "") + "'}"
                        End If

                        Dim bAggiungi As Boolean = True
                        Dim CL As ListBox_FBItem
                        ' Without a code field, or when grouping, the shown text also serves as the value.
                        If TABCODFIELD <> "" And GROUPBY = False Then
                            CL.Value = DB.FieldValue(TABCODFIELD)
                        Else
                            CL.Value = TXT
                        End If

                        '27.11.2012
                        Dim TXT2 As String
                        TXT2 = TXT
                        ' The extra ';' fields are appended with single spaces, and an empty field
                        ' still adds its space.
                        For I = 1 To UBound(vFLD)
                            If vFLD(I) = "" Then
                                Exit For

                            Else
                                TXT2 = TXT2 + " " + Conv(DB.FieldValue(vFLD(I)), VariantType.String, "")
                            End If
                        Next
                        CL.Text = TXT2


                        ' The same web ListItem is added on every platform, so desktop controls
                        ' also hold ListItem objects that carry both text and value.
                        Dim li As System.Web.UI.WebControls.ListItem
                        li = New System.Web.UI.WebControls.ListItem(CL.Text, CL.Value)
                        li.Value = CL.Value
                        li.Text = CL.Text

                        If IsWebProject() = True Then

                            CB.Items.Add(li)

                        Else

                            CB.Items.Add(li)

                        End If
                    End If

                Loop
                Finally
                DB.Close()
                End Try
                DB = Nothing
                '*********************************
            Else

                ' With no table name, the caller's items are added as they are, and each must be a
                ' ListItem. A Nothing collection makes the loop fail into the outer Catch, leaving
                ' only the blank entry.
                For Each li As System.Web.UI.WebControls.ListItem In cExternalListItem
                    If IsWebProject() = True Then

                        CB.Items.Add(li)

                    Else
                        CB.Items.Add(li)

                    End If
                Next
            End If

            'WPF/WFORM
            Try
                If IsWebProject() Then
                    'WEB
                Else
                    ' The filled items are copied into a new WPF combo box kept in GBL_COMBOSAVED
                    ' under sKEY, whatever the type of CB, though only WPF combo boxes are
                    ' restored from it. Any failure while saving is swallowed, so the filled
                    ' control is kept.
                    Dim nCoB As System.Windows.Controls.ComboBox
                    nCoB = New System.Windows.Controls.ComboBox
                    nCoB.Items.Clear()
                    For I = 0 To CB.Items.Count - 1
                        nCoB.Items.Add(CB.Items(I))
                    Next
                    GBL_COMBOSAVED.Add(nCoB, sKEY)
                    GBL_KEYWORDS_COLLECTIONTABLE.Add("CS_" & sKEY, Nothing)

                End If
            Catch ex As Exception

            End Try


            'WEB
            Try
                If IsWebProject() Then
                    '***************************************************
                    Dim dd_save As System.Web.UI.WebControls.DropDownList
                    ' Both session collections are created on first use, so each web session keeps
                    ' its own cache, and only drop-down lists are saved.
                    If System.Web.HttpContext.Current.Session("GBL_COMBOSAVED") Is Nothing Then
                        System.Web.HttpContext.Current.Session("GBL_COMBOSAVED") = New Collection
                    End If
                    Select Case CB.GetType.ToString
                        Case "System.Web.UI.WebControls.DropDownList"
                            dd_save = New System.Web.UI.WebControls.DropDownList
                            dd_save.Items.Clear()
                            For I = 0 To CB.Items.Count - 1
                                dd_save.Items.Add(CB.Items(I))
                            Next
                            System.Web.HttpContext.Current.Session("GBL_COMBOSAVED").Add(dd_save, sKEY)

                            If System.Web.HttpContext.Current.Session("GBL_KEYWORDS_COLLECTIONTABLE") Is Nothing Then
                                System.Web.HttpContext.Current.Session("GBL_KEYWORDS_COLLECTIONTABLE") = New Collection
                            End If
                            System.Web.HttpContext.Current.Session("GBL_KEYWORDS_COLLECTIONTABLE").Add("CS_" & sKEY)

                    End Select
                    '*************************************************

                End If

            Catch ex As Exception

            End Try

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Text and Value go into a web ListItem whatever CB is, matching the items SetComboBox_Table
    ''' adds.
    ''' </summary>
    Public Sub SetComboBox_AddValue(ByVal CB As Object, ByVal Value As String, ByVal Text As String)
        Dim itmCollection As System.Web.UI.WebControls.ListItem
        itmCollection = New System.Web.UI.WebControls.ListItem(Text, Value)
        CB.Items.Add(itmCollection)
    End Sub

    ''' <summary>
    ''' List boxes are read through GetComboBox_Value with the same GetValue flag, so both kinds of
    ''' control return their value the same way.
    ''' </summary>
    Public Function GetListBox_Value(ByVal CB As Object, Optional ByVal GetValue As Boolean = True) As String
        GetListBox_Value = GetComboBox_Value(CB, GetValue)
    End Function

End Module
