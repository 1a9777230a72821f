Imports ClsB_Base
Imports ClsB_Base.Global
Public Module ToDoList

    Public GBL_MSG_TODOLIST As String = "Attività Pianificate"
    Dim TDL1 = Nothing
    Dim TDL2 = Nothing
    ''' <summary>
    ''' The file is named after the company unless IsUser is set. In that case NomeUtente is used,
    ''' or GBLUSER_NAME when NomeUtente is empty. The name goes through IOValidName and gets a .txt
    ''' extension.
    ''' </summary>
    Public Function NomeFile_ToDoList(Optional IsUser As Boolean = False, Optional NomeUtente As String = "") As String
        Dim s As String
        s = GetCOMPANY_NAME()
        If IsUser Then
            If Conv(NomeUtente, VariantType.String, "") = "" Then
                s = GBLUSER_NAME
            Else
                s = NomeUtente
            End If
        End If
        s = IOValidName(s)
        NomeFile_ToDoList = GetPath_Archivio("TODOLIST") + "\" + s + ".txt"
    End Function
    ''' <summary>
    ''' A missing file yields an empty string. Otherwise every line is followed by CrLf, so a
    ''' non-empty result always ends with one.
    ''' </summary>
    Public Function ReadToDoList(Optional IsUser As Boolean = False, Optional NomeUtente As String = "") As String
        Dim s As String = ""
        Dim f As String = NomeFile_ToDoList(IsUser, NomeUtente)
        If Not IOExist(f) Then
            ReadToDoList = ""
            Return ReadToDoList
        End If
        Dim v() As String = IOReadTextFile(f, False)
        Dim i As Integer
        For i = 0 To UBound(v)
            s = s & v(i) + vbCrLf
        Next
        ReadToDoList = s
    End Function
    ''' <summary>
    ''' IsUser defaults to True here but to False in ReadToDoList. Writing an empty text in
    ''' overwrite mode deletes the file, while appending an empty text does nothing. The result is
    ''' True in every case.
    ''' </summary>
    Public Function WriteToDoList(ByVal TextToWrite As String, Optional IsUser As Boolean = True, Optional NomeUtente As String = "", Optional InAppend As Boolean = False) As Boolean
        Dim f As String = NomeFile_ToDoList(IsUser, NomeUtente)
        Dim x(0) As String
        If InAppend = False Then
            If TextToWrite = "" Then
                IOKill(f, True)
            Else
                x(0) = TextToWrite
                IOWriteTextFile(f, x, False, False)
            End If
        Else
            If TextToWrite = "" Then
            Else
                x(0) = TextToWrite
                IOWriteTextFile(f, x, True, False)
            End If
        End If
        Return True
    End Function

    Public Function ViewToDoList() As Boolean
        Dim tdlGeneric = ToDoList.ReadToDoList(False, "")
        Dim tdlUtente = ToDoList.ReadToDoList(True, "")
        Dim header As String
        ' The company note is shown only if it holds something other than line breaks. The user
        ' note is always shown and is the only one made editable.
        If tdlGeneric.Replace(vbCrLf, "") <> "" Then
            If TDL1 IsNot Nothing Then
                TDL1.Close()
            End If
            header = Traduci(GBL_MSG_TODOLIST, GlobalLanguage.Corrente, True, True, False) + " : " + GetCOMPANY_NAME()
            TDL1 = New Wpf_PostIt(tdlGeneric, header, 450, 400, 550, 50)
            TDL1.Topmost = True
            TDL1.Show()
        End If
        Dim p As Boolean = True
        If TDL2 IsNot Nothing Then
            TDL2.Close()
        End If
        header = Traduci(GBL_MSG_TODOLIST, GlobalLanguage.Corrente, True, True, False) + " : Utente " + GBLUSER_NAME
        ' This call differs from the company window only in the fifth argument (90 instead of
        ' 550), the slot that PostIt fills with Wnd_PosX.
        TDL2 = New Wpf_PostIt(tdlUtente, header, 450, 400, 90, 50)
        TDL2.Topmost = True

        Dim NomeTextFIle As String
        NomeTextFIle = ToDoList.NomeFile_ToDoList(True, "")
        TDL2.AllowModifyForUser()

        TDL2.Show()
        Return False
    End Function
    ''' <summary>
    ''' In modal use the result is True only when ShowDialog returns True. Non-modal windows are
    ''' shown topmost and the result is always False.
    ''' </summary>
    Public Function PostIt(ByVal wMsg As String, Optional wHeader As String = "", Optional Wnd_Width As Integer = 0, Optional Wnd_Height As Integer = 0, Optional Wnd_PosX As Integer = 0, Optional Wnd_PosY As Integer = 0, Optional Modale As Boolean = False) As Boolean
        Dim fPostIt As New Wpf_PostIt(wMsg, wHeader, Wnd_Width, Wnd_Height, Wnd_PosX, Wnd_PosY)
        If Modale Then
            If fPostIt.ShowDialog() = True Then
                Return True
            Else
                Return False
            End If
        End If
        fPostIt.Topmost = True
        fPostIt.Show()
        Return False
    End Function
End Module
