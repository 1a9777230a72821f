Imports System.Windows
Imports System.Windows.Forms
Public Module ToDoList
    Public GBL_MSG_TODOLIST As String = "Attività Pianificate"
    ''' <summary>
    ''' Declared without a type, so these hold Object and calls such as Close and Show on them are
    ''' bound late, at run time.
    ''' </summary>
    Private TDL1 = Nothing '-- Todo List Companny
    Private TDL2 = Nothing '-- Todo List User
    ''' <summary>
    ''' Uses the company name by default; for a user it takes NomeUtente, or GBLUSER_NAME when that
    ''' is empty, then passes the name through IOValidName and adds ".txt".
    ''' </summary>
    Public Function NomeFile_ToDoList(Optional ByVal IsUser As Boolean = False, Optional ByVal NomeUtente As String = "") As String
        Dim nomefile As String = CType(GetCOMPANY_NAME(), String)
        If IsUser = True Then
            If Conv(NomeUtente, VariantType.String) = "" Then
                nomefile = GBLUSER_NAME
            Else
                nomefile = NomeUtente
            End If

        End If

        nomefile = IOValidName(nomefile)
        Return CType(GetPath_Archivio("TODOLIST") & "\" & nomefile & ".txt", String)
    End Function
    ''' <summary>
    ''' Defaults to the company file, whereas WriteToDoList defaults to the user file; a missing
    ''' file gives "", and every row gets a trailing vbCrLf, so rows "a" and "b" give "a" vbCrLf "b"
    ''' vbCrLf.
    ''' </summary>
    Public Function ReadToDoList(Optional ByVal IsUser As Boolean = False, Optional ByVal NomeUtente As String = "") As String
        Dim descri As String = ""
        Dim nomefile As String = NomeFile_ToDoList(IsUser, NomeUtente)
        If Not IOExist(nomefile) Then Return ""
        Dim rows() As String
        rows = IOReadTextFile(nomefile)
        Dim i As Integer
        For i = 0 To UBound(rows)
            descri = descri & rows(i) & vbCrLf
        Next
        Return descri

    End Function
    Public Function WriteToDoList(ByVal TextToWrite As String, Optional ByVal IsUser As Boolean = True, Optional ByVal NomeUtente As String = "", Optional ByVal InAppend As Boolean = False) As Boolean
        Dim nomefile As String = NomeFile_ToDoList(IsUser, NomeUtente)
        ' In overwrite mode empty text deletes the file; in append mode empty text changes
        ' nothing, and both cases return True.
        If InAppend = False Then
            If TextToWrite = "" Then
                IOKill(nomefile)
            Else
                Dim r(0) As String
                r(0) = TextToWrite
                IOWriteTextFile(nomefile, r)
            End If
        Else
            If TextToWrite = "" Then Return True
            Dim r(0) As String
            r(0) = TextToWrite
            IOWriteTextFile(nomefile, r, True)
        End If
        Return True
    End Function
    Public Function ViewToDoList() As Boolean
        '----> Company
        Dim txt1 As String = ReadToDoList()
        Dim txt2 As String = ReadToDoList(True)
        '--- Finestra Base
        If txt1.Replace(vbCrLf, "") <> "" Then
            If TDL1 IsNot Nothing Then TDL1.Close()
            Dim hdr As String = Traduci(GBL_MSG_TODOLIST) & " : " & GetCOMPANY_NAME()
            TDL1 = New Wpf_PostIt(txt1, hdr, 450, 400, 550, 50)
            TDL1.Topmost = True
            TDL1.Show()
        End If
        ViewToDoList = True

        '--- Finestra User
        If TDL2 IsNot Nothing Then TDL2.Close()
        Dim hdr2 As String = Traduci(GBL_MSG_TODOLIST) & " : Utente " & GBLUSER_NAME
        ' The arguments follow PostIt's order of width, height, X and Y, so both windows are 450
        ' by 400 and share Y 50, the company one at X 550 and the user one at X 90.
        TDL2 = New Wpf_PostIt(txt2, hdr2, 450, 400, 90, 50)
        TDL2.Topmost = True
        Dim nomefile As String = NomeFile_ToDoList(True)
        TDL2.AllowModifyForUser()
        TDL2.Show()
        Return False

    End Function
    Public Function PostIt(ByVal wMsg As String, Optional ByVal wHeader As String = "", Optional ByVal Wnd_Width As Integer = 0, Optional ByVal Wnd_Height As Integer = 0, Optional ByVal Wnd_PosX As Integer = 0, Optional ByVal Wnd_PosY As Integer = 0, Optional ByVal Modale As Boolean = False) As Boolean
        Dim wwnd As New Wpf_PostIt(wMsg, wHeader, Wnd_Width, Wnd_Height, Wnd_PosX, Wnd_PosY)
        If Modale = True Then
            ' ShowDialog returns a nullable Boolean, so both False and Nothing lead to False; the
            ' modeless branch returns False as soon as the window is shown.
            If wwnd.ShowDialog = True Then
                Return True
            Else
                Return False
            End If
        Else
            wwnd.Topmost = True
            wwnd.Show()
            Return False
        End If
    End Function
End Module
