' Drives Word, Excel and Project through late-bound COM automation, working on one file remembered
' per instance. OpenFile trims the path and checks its extension. It starts only the matching
' application and keeps it in one of three fields; a Project file is also opened at that point.
' Close shuts down whichever applications exist. The Word methods reopen the remembered file to
' replace text or convert it. The Excel methods build a new workbook from that file or from a
' target file, write or read cells, and save by deleting and recreating the target. The Project
' methods act on the first loaded project: they find resources by initials and tasks by name, and
' read or write one day of work through timescale data. Most steps sit in Try blocks whose Catch
' discards the error, so failures surface only as empty, -1 or False results or through the public
' error flag.
Imports System.Drawing
Imports System.Runtime.InteropServices.Marshal
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.IO
Imports System.Diagnostics.Debug
Imports ClsB_Base.MimeTypes_Consts
Imports System.Data.OleDb

''' <summary>
''' OpenFile, called directly or through the one-argument constructor, must run before any other
''' member, because every method reads FileName and one of the application fields.
''' </summary>
Public Class MSOffice
    ''' <summary>
    ''' Trimmed path set by OpenFile. Word and Excel methods use it as the source document or
    ''' template. The save routines compare it with the target name to choose between saving in
    ''' place and saving elsewhere.
    ''' </summary>
    Private FileName As String = ""
    ''' <summary>
    ''' Only one of the three application fields is set by OpenFile, according to the extension. The
    ''' other two stay Nothing, so late-bound calls on them throw and are caught by the surrounding
    ''' Try blocks.
    ''' </summary>
    Private OBJWORD As Object
    Private OBJEXCEL As Object
    Private OBJPROJECT As Object
    ''' <summary>
    ''' Reset to False at the start of Project_GetTask_PlannerJob and set to True there whenever
    ''' reading a day's timescale value throws.
    ''' </summary>
    Public Project_GetTask_PlannerJob_Error As Boolean = False
    ''' <summary>
    ''' Read by Word_ReplaceText when printing is requested; both of its branches make the same
    ''' PrintOut call.
    ''' </summary>
    Public PrintPreview As Boolean = APPLICATION_PRINTPREVIEW

        ''' <summary>
        ''' Leaves every application field Nothing; OpenFile has to be called before the other
        ''' methods do anything.
        ''' </summary>
        Public Sub New()

        End Sub


        ''' <summary>
        ''' Opens the file at once. Because OpenFile swallows errors, a bad path still yields an
        ''' instance, just one with no application started.
        ''' </summary>
        Public Sub New(FileNameInput As String)

            OpenFile(FileNameInput)

        End Sub


        Public Sub OpenFile(FileNameInput As String)
            Try

                ' Leading and trailing blanks are dropped, so " C:\a.doc " is stored and later
                ' compared as "C:\a.doc".
                FileName = FileNameInput.Trim

                ' Matching is case-insensitive but exact, so only DOC, XLS and MPP start an
                ' application; report.docx or book.xlsx fall through and leave all three fields
                ' Nothing.
                Select Case UCase(IOFileProperty_Extension(FileName))
                    Case "DOC"
                        ' Only the application is started here; each Word method opens the
                        ' document itself later.
                        OBJWORD = CreateObject("Word.Application")
                    Case "XLS"
                        OBJEXCEL = CreateObject("Excel.Application")
                    Case "MPP"
                        OBJPROJECT = CreateObject("MSProject.Application")
                        ' Project is the only application that loads the file during OpenFile, and
                        ' only when the file exists. The Project methods then read Projects(1), so
                        ' this file is the project they work on.
                        If IOExist(FileName) Then OBJPROJECT.FileOpen(FileName)
                End Select
            Catch ex As Exception
            End Try
        End Sub


        ''' <summary>
        ''' Shuts down whatever applications this instance started. When ShowFile is True, Excel is
        ''' instead left running with the file reopened for the user.
        ''' </summary>
        Public Sub Close(Optional ShowFile As Boolean = False)
            Try
                ' Each application has its own Try, so a field that is Nothing throws here and is
                ' skipped without stopping the Excel and Project shutdown below.
                OBJWORD.Quit()
                OBJWORD = Nothing
            Catch ex As Exception
            End Try
            Try
                Dim I, NumFogli As Integer
                Try
                    NumFogli = CInt(OBJEXCEL.Workbooks.Count)
                    ' Closing runs from the highest index down, because closing a workbook
                    ' renumbers the ones after it and an upward loop would skip some.
                    For I = NumFogli To 1 Step -1
                        OBJEXCEL.Workbooks(I).Close(SaveChanges:=False)
                    Next
                Catch ex As Exception
                End Try
                ' With ShowFile, every workbook is closed unsaved first, then the original
                ' FileName is opened in a visible Excel. OBJEXCEL is kept, so the instance still
                ' holds that Excel.
                If ShowFile Then
                    OBJEXCEL.Visible = True
                    OBJEXCEL.Workbooks.Open(FileName)
                Else
                    OBJEXCEL.Quit()
                    ReleaseComObject(OBJEXCEL)
                    OBJEXCEL = Nothing
                End If
                ' A garbage collection is forced after the Excel reference is released, so
                ' leftover COM wrappers can be finalized.
                GC.Collect()
            Catch ex As Exception
            End Try
            Try
                OBJPROJECT.FileClose()
                OBJPROJECT = Nothing
            Catch ex As Exception
            End Try
        End Sub


    ''' <summary>
    ''' Opens FileName, applies every OldString to NewString pair from CollReplaceText as whole-word
    ''' replace-all, and can show or print the result. It then closes without saving, saves in
    ''' place, or saves a copy, depending on SaveFileName.
    ''' </summary>
    Public Sub Word_ReplaceText(SaveFileName As String, CollReplaceText As Collection, Optional bVISIBILE As Boolean = False, Optional bSTAMPA As Boolean = False, Optional bSTAMPA_ANTEPRIMA As Boolean = False)

        Try


            ' The template is opened read-only so replacements never change it, unless the save
            ' name is the template itself.
            Dim doc2 = OBJWORD.Documents.Open(FileName:=FileName, ReadOnly:=(Conv(FileName, VariantType.String, "") <> Conv(SaveFileName, VariantType.String, "")))
            Dim doc = doc2

            ' Word stays hidden while the replacements run and is shown afterwards only if
            ' bVISIBILE is set.
            OBJWORD.Visible = False

            Dim wrdDoc As Object

            ' All replacements search this one Content range of the document's main text.
            wrdDoc = doc.Content


            Try
                Dim i As Integer
                ' The outer loop runs exactly once, so each replacement pair is applied one time,
                ' in collection order.
                For i = 1 To 1
                    For Each ElementRep As OFFICE_WORD_ReplaceText In CollReplaceText
                        Dim FoundText As String
                        Dim NewText As String
                        Try
                            FoundText = ElementRep.OldString
                            NewText = ElementRep.NewString
                            If True Then
                                ' Replace:=2 is Word's replace-all value, so every match in the
                                ' range changes. MatchWholeWord keeps a key such as NAME from
                                ' being replaced inside NAMES. Each pair has its own Try, so one
                                ' failing pair does not stop the rest.
                                wrdDoc.Find.Execute(FindText:=FoundText, MatchWholeWord:=True, ReplaceWith:=NewText, Replace:=2)
                            End If
                        Catch ex As Exception

                        End Try
                    Next
                Next
            Catch ex As Exception
                Dim A As String = ""
            End Try
            If bVISIBILE Then
                OBJWORD.Visible = True
            End If
            ' Background:=False makes PrintOut return only after Word has finished spooling, so
            ' the close calls below cannot cut the print job short.
            If bSTAMPA Then
                If PrintPreview Then
                    doc.PrintOut(Background:=False)
                Else
                    doc.PrintOut(Background:=False)
                End If
            End If
            ' An empty save name discards the edits. A save name equal to FileName saves over the
            ' template, which was opened writable for this case. Any other name writes a new file
            ' and leaves the template unchanged.
            If Conv(SaveFileName, VariantType.String, "") = "" Then
                doc.Close(SaveChanges:=False)
            Else
                If Conv(FileName, VariantType.String, "") = Conv(SaveFileName, VariantType.String, "") Then
                    doc.Save()
                Else
                    ' The target folder is created first, so SaveAs into a path that does not
                    ' exist yet still works.
                    IOCreateDirectory(IOFileProperty_Path(SaveFileName))
                    doc.SaveAs(FileName:=SaveFileName)
                End If
            End If
            doc.Close()
            doc = Nothing
        Catch ex As Exception
            Dim A As String = ""
        End Try


    End Sub

    ''' <summary>
    ''' 17 is Word's PDF save-format value, passed through to Word_SaveAs.
    ''' </summary>
    Public Sub Word_SaveAsPDF(SaveFileName As String)

        Word_SaveAs(SaveFileName, 17)

    End Sub


    ''' <summary>
    ''' 8 is Word's HTML save-format value.
    ''' </summary>
    Public Sub Word_SaveAsHtml(SaveFileName As String)

        Word_SaveAs(SaveFileName, 8)

    End Sub


    ''' <summary>
    ''' 2 is Word's plain-text save-format value.
    ''' </summary>
    Public Sub Word_SaveAsTxt(SaveFileName As String)

        Word_SaveAs(SaveFileName, 2)

    End Sub


    ''' <summary>
    ''' Opens FileName read-only and writes a copy in the given Word save format, so the source file
    ''' is never changed. Any error, such as a locked target, is swallowed and nothing is reported.
    ''' </summary>
    Public Sub Word_SaveAs(SaveFileName As String, SaveFileFormat As Integer)

        Try

            Dim doc2 = OBJWORD.Documents.Open(FileName:=FileName, ReadOnly:=True)
            Dim doc = doc2

            OBJWORD.Visible = False


            ' Creates the target's folder before saving, so a new output directory needs no
            ' separate setup.
            IOCreateDirectory(IOFileProperty_Path(SaveFileName))
            doc.SaveAs(FileName:=SaveFileName, FileFormat:=SaveFileFormat)

            doc.Close()
            doc = Nothing


        Catch ex As Exception
            Dim A As String = ""
        End Try

    End Sub


    ''' <summary>
    ''' Passes an empty save name, so the shared routine reads from a new workbook built on FileName
    ''' and never calls SaveAs.
    ''' </summary>
    Public Function Excel_GetCellValue(Row As Integer, Col As Integer, Optional WorkSheetName As String = "") As String

        Return Excel_GetSetCellValue("", "GET", "", Row, Col, WorkSheetName)

    End Function


    ''' <summary>
    ''' Passes FileName as the save name, so the shared routine deletes FileName and saves the
    ''' edited workbook over it. Each call rebuilds and saves the whole file, so setting ten cells
    ''' means ten full saves.
    ''' </summary>
    Public Sub Excel_SetCellValue(Value As Object, Row As Integer, Col As Integer, Optional WorkSheetName As String = "")

        Call Excel_GetSetCellValue(FileName, "SET", Value, Row, Col, WorkSheetName)

    End Sub


    ''' <summary>
    ''' Fills one worksheet of a workbook from a two-dimensional array of cell descriptions and
    ''' applies text, bold, borders, back colour, column width and range grid colours. It saves the
    ''' result to SaveFileName, either new or replacing the existing file.
    ''' </summary>
    Public Function Excel_ScriviFoglio(SaveFileName As String,
                                       WorkSheetName As String,
                                       aCells As OFFICE_Excel_Cells(,),
                                       Optional bDeleteWorkSheets As Boolean = False,
                                       Optional MaxRows As Integer = 0,
                                       Optional IsLandscape As Boolean = False) As String

        ' Excel limits sheet names to 31 characters; this keeps the first 30, so a 40-character
        ' name becomes its first 30.
        WorkSheetName = Mid(WorkSheetName, 1, 30)

        Dim OutputString As String = ""

        Try

            Dim WBook As Object
            Dim WorkSheet As Object = Nothing
            Dim CELL As Object = Nothing
            Dim WorksheetNew As Object

            ' With no existing target, a blank workbook is started. Otherwise the new workbook is
            ' built from the target file, so its sheets and content are kept.
            If Not IOExist(SaveFileName) Then
                WBook = OBJEXCEL.Workbooks.Add()
            Else
                ' The new workbook is based on the existing target file, so its sheets are kept.
                WBook = OBJEXCEL.Workbooks.Add(SaveFileName)
            End If

            If WorkSheetName <> "" Then

                ' Deletes from the last sheet down. Excel refuses to delete a workbook's last
                ' sheet, so that call throws and is caught. One sheet survives, and the named
                ' sheet is then added after it.
                If bDeleteWorkSheets Then
                    Try
                        Dim NumFogli As Integer = CInt(WBook.Worksheets.Count)
                        Dim I As Integer
                        For I = NumFogli To 1 Step -1
                            WBook.Worksheets(I).Delete()
                        Next
                    Catch ex As Exception
                    End Try
                End If

                Try ' Prova a settare la worksheet come quella che esiste già
                    ' Looking up a missing sheet name throws, which sends control to the branch
                    ' that creates the sheet.
                    WorkSheet = WBook.Worksheets.Item(WorkSheetName)
                Catch ex As Exception
                    Try ' Prova ad aggiungere una nuova worksheet
                        ' Missing for Before and the current last sheet for After place the new
                        ' sheet at the end. Its name is set on the object Add returns, and the
                        ' sheet is then fetched again by that name.
                        WorksheetNew = WBook.Worksheets.Item(WBook.Worksheets.Count)
                        WBook.Worksheets.Add(System.Reflection.Missing.Value, WorksheetNew).Name = WorkSheetName
                        WorkSheet = WBook.Worksheets.Item(WorkSheetName)
                    Catch ex2 As Exception
                    End Try
                End Try

            Else

                ' Without a name, the first sheet is used, whatever it is called.
                WorkSheet = WBook.Worksheets.Item(1)

            End If


            ' Landscape is applied only when requested; otherwise the sheet's existing orientation
            ' is left as is.
            If IsLandscape Then
                Dim PageSetup As Object = WorkSheet.PageSetup
                PageSetup.Orientation = 2 'Landscape
            End If

            Dim ColAuto As Boolean = True

            If aCells IsNot Nothing Then

                ' Both loops start at 1, matching Excel's 1-based cells, so row 0 and column 0 of
                ' aCells are never written.
                For Row As Integer = 1 To UBound(aCells)

                    ' MaxRows of 0 means no limit. With MaxRows = 3, rows 1 to 3 are written and
                    ' the loop stops at row 4.
                    If MaxRows > 0 And MaxRows < Row Then Exit For

                    For Col As Integer = 1 To UBound(aCells, 2)

                        ' Each cell has its own Try, so a bad value or format skips only the rest
                        ' of that cell's styling and not the rest of the sheet.
                        Try
                            CELL = WorkSheet.Cells(Row, Col)
                            CELL.Value = Conv(aCells(Row, Col).Value, VariantType.String, "")

                            ' Font
                            If CBool(Conv(aCells(Row, Col).Bold, VariantType.Boolean, "")) Then
                                CELL.Font.Bold = True
                            End If
                            ' Range
                            If Conv(aCells(Row, Col).Range, VariantType.String, "") <> "" Then
                                ' A range with hidden or coloured grid lines forces Border to True
                                ' in the caller's array element, so both this cell and the whole
                                ' range below get an outline.
                                If Conv(aCells(Row, Col).Range_GridHide, VariantType.Boolean, "") = True Then
                                    aCells(Row, Col).Border = True
                                End If
                                If Not aCells(Row, Col).Range_GridColor = Nothing Then
                                    aCells(Row, Col).Border = True
                                End If
                            End If
                            ' Border
                            If CBool(Conv(aCells(Row, Col).Border, VariantType.Boolean, "")) Then
                                CELL.BorderAround()
                            End If
                            ' BackColor
                            If Not aCells(Row, Col).BackColor = Nothing Then
                                ' The colour goes through the hex string from
                                ' ConvColorToRGBInverted, and ConvHexToDec turns that string into
                                ' the number Interior.Color takes.
                                Dim sColor As String = ConvColorToRGBInverted(aCells(Row, Col).BackColor)
                                CELL.Interior.Color = ConvHexToDec(sColor)
                            End If
                            ' Width
                            If Conv(aCells(Row, Col).Width, VariantType.Integer, "") > 0 Then
                                Try
                                    CELL.ColumnWidth = Conv(aCells(Row, Col).Width, VariantType.Integer, "")
                                    ' Any single positive width anywhere in the array turns off
                                    ' the autofit of every column at the end.
                                    ColAuto = False
                                Catch ex As Exception
                                End Try
                            End If
                        Catch ex As Exception
                        End Try


                        ' Range handling has its own Try, separate from the per-cell formatting
                        ' above, so a bad range address does not undo the cell's own styling.
                        Try
                            ' Border indexes 12 and 11 are kept in these variables and reused by
                            ' both grid-recolouring cases below.
                            Dim LineRight As Integer = 12
                            Dim LineBottom As Integer = 11
                            ' The address is passed straight to WorkSheet.Range, for example
                            ' "A1:C4". It is processed again for every cell that carries it.
                            Dim aCellsRange As String = Conv(aCells(Row, Col).Range, VariantType.String, "")
                            If Conv(aCellsRange, VariantType.String, "") <> "" Then
                                If CBool(Conv(aCells(Row, Col).Border, VariantType.Boolean, "")) Then
                                    WorkSheet.Range(aCellsRange).BorderAround()
                                End If
                                ' Hiding the grid recolours those lines to white, or to the cell's
                                ' back colour when one is set, so they match the fill.
                                If Conv(aCells(Row, Col).Range_GridHide, VariantType.Boolean, "") = True Then
                                    Dim BorderColorRGB As String = ConvColorToRGBInverted(Color.White)
                                    If Not aCells(Row, Col).BackColor = Nothing Then
                                        BorderColorRGB = ConvColorToRGBInverted(aCells(Row, Col).BackColor)
                                    End If
                                    Try
                                        WorkSheet.Range(aCellsRange).Borders(LineRight).Color = ConvHexToDec(BorderColorRGB)
                                    Catch ex As Exception
                                    End Try
                                    Try
                                        WorkSheet.Range(aCellsRange).Borders(LineBottom).Color = ConvHexToDec(BorderColorRGB)
                                    Catch ex As Exception
                                    End Try
                                End If
                                ' The grid colour is applied after the hide step, so when both are
                                ' set the explicit grid colour wins.
                                If Not aCells(Row, Col).Range_GridColor = Nothing Then
                                    Dim BorderColorRGB As String = ConvColorToRGBInverted(aCells(Row, Col).Range_GridColor)
                                    Try
                                        WorkSheet.Range(aCellsRange).Borders(LineRight).Color = ConvHexToDec(BorderColorRGB)
                                    Catch ex As Exception
                                    End Try
                                    Try
                                        WorkSheet.Range(aCellsRange).Borders(LineBottom).Color = ConvHexToDec(BorderColorRGB)
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If
                        Catch ex As Exception
                            Dim A As String = ""
                        End Try


                    Next

                Next

            End If



            ' Autofit runs over all columns only when no cell gave an explicit width.
            If ColAuto Then WorkSheet.Columns.AutoFit()


            CELL = Nothing
            WorkSheet = Nothing

            ' Salva come: SaveAs
            If Conv(SaveFileName, VariantType.String, "") = "" Then
            Else
                ' An empty save name skips saving. Otherwise the existing file is deleted first,
                ' so SaveAs never runs into a file already at that path. A different name also
                ' gets its folder created. The Trim in OpenFile matters here, because the
                ' comparison is exact.
                If Conv(FileName, VariantType.String, "") = Conv(SaveFileName, VariantType.String, "") Then
                    IOKill(SaveFileName, True, False)
                    WBook.SaveAs(SaveFileName)
                Else
                    IOKill(SaveFileName, True, False)
                    IOCreateDirectory(IOFileProperty_Path(SaveFileName))
                    WBook.SaveAs(SaveFileName)
                End If
            End If

            ' The workbook is closed whether or not it was saved, but the Excel application stays
            ' open until Close is called.
            WBook.Close()
            WBook = Nothing


        Catch ex As Exception
            Dim A As String = ""
        End Try

        Return OutputString

    End Function


    ''' <summary>
    ''' Shared by the Get and Set wrappers. GetSet equal to "SET" writes Value; any other string
    ''' reads the cell as text. The returned string is filled only on a read.
    ''' </summary>
    Private Function Excel_GetSetCellValue(SaveFileName As String, GetSet As String, Value As Object, Row As Integer, Col As Integer, Optional WorkSheetName As String = "") As String

        Dim OutputString As String = ""

        Try

            Dim WBook As Object
            Dim WorkSheet As Object = Nothing
            Dim RANGE As Object = Nothing
            Dim WorksheetNew As Object


            ' Always starts from a new workbook based on FileName, so a read sees the file as
            ' saved on disk and not any unsaved edits.
            WBook = OBJEXCEL.Workbooks.Add(FileName)


            ' A missing sheet is created exactly as in Excel_ScriviFoglio, so even a read can add
            ' a sheet to the in-memory workbook.
            If WorkSheetName <> "" Then

                Try ' Prova a settare la worksheet come quella che esiste già
                    WorkSheet = WBook.Worksheets.Item(WorkSheetName)
                Catch ex As Exception
                    Try ' Prova ad aggiungere una nuova worksheet
                        WorksheetNew = WBook.Worksheets.Item(WBook.Worksheets.Count)
                        WBook.Worksheets.Add(System.Reflection.Missing.Value, WorksheetNew).Name = WorkSheetName
                        WorkSheet = WBook.Worksheets.Item(WorkSheetName)
                    Catch ex2 As Exception
                    End Try
                End Try

            Else

                WorkSheet = WBook.Worksheets.Item(1)

            End If


            ' Row and Col are 1-based Excel indexes; Cells(1, 1) is A1.
            RANGE = WorkSheet.Cells(Row, Col)


            Select Case GetSet
                Case "SET"
                    RANGE.Value = Value
                Case Else
                    OutputString = Conv(RANGE.Value, VariantType.String, "")
            End Select


            RANGE = Nothing
            WorkSheet = Nothing

            ' Salva come: SaveAs
            If Conv(SaveFileName, VariantType.String, "") = "" Then
            Else
                ' The save branch is the same as in Excel_ScriviFoglio: delete the target, create
                ' its folder if it is new, and SaveAs.
                If Conv(FileName, VariantType.String, "") = Conv(SaveFileName, VariantType.String, "") Then
                    IOKill(SaveFileName, True, False)
                    WBook.SaveAs(SaveFileName)
                Else
                    IOKill(SaveFileName, True, False)
                    IOCreateDirectory(IOFileProperty_Path(SaveFileName))
                    WBook.SaveAs(SaveFileName)
                End If
            End If

            WBook.Close()
            WBook = Nothing

        Catch ex As Exception
            Dim A As String = ""
        End Try

        Return OutputString

    End Function

    ''' <summary>
    ''' Returns True only if the first task whose name exactly equals PrjName has Status 0. Later
    ''' tasks with the same name are never checked, and with no Try any COM error reaches the
    ''' caller.
    ''' </summary>
    Public Function Project_TaskIsComplete(PrjName As String) As Boolean
        Dim ProjectNumber As Long = 1
        Dim PrjDoc = OBJPROJECT.Projects(ProjectNumber)
        For Each eTask In PrjDoc.Tasks
            ' Blank rows in a Project task list come back as Nothing, so they are skipped before
            ' their Name is read.
            If eTask IsNot Nothing AndAlso Conv(eTask.Name, VariantType.String, "") = PrjName Then
                If eTask.Status = 0 Then Return True
                Exit For
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns the WBS code of a task found by exact name, or an empty string. The loop does not
    ''' stop at a match, so with two tasks named alike whose codes are 1.2 and 3.1, the result is
    ''' "3.1".
    ''' </summary>
    Public Function Project_TaskCode(PrjName As String) As String
        Dim TaskCode As String = ""
        Try
            Dim ProjectNumber As Long = 1
            Dim PrjDoc = OBJPROJECT.Projects(ProjectNumber)
            For Each PrjTask In PrjDoc.Tasks
                Try
                    If Conv(PrjTask.Name, VariantType.String, "") = PrjName Then
                        TaskCode = Conv(PrjTask.WBS, VariantType.String, "")
                    End If
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try
        Return TaskCode
    End Function


    ''' <summary>
    ''' Appends a task with the given name, dates and notes, assigns it to the resource with the
    ''' given initials if that resource exists, and books the planned hours on the start date.
    ''' </summary>
    Public Sub Project_CreateNewTask(PrjName As String, Note As String, Optional DataIniz As Date = #12/30/1899#, Optional DataFin As Date = #12/30/1899#, Optional ResourceInitials As String = "", Optional OrePianificate As Double = 8)
        ' The 1899 defaults, or any year before 2000, fall back to today; calling with no dates
        ' gives a task that starts and ends today.
        If DataIniz.Year < 2000 Then DataIniz = Now.Date
        If DataFin.Year < 2000 Then DataFin = Now.Date
        Try


            Dim ProjectNumber As Long = 1
            Dim PrjDoc = OBJPROJECT.Projects(ProjectNumber)
            Dim NewTask = PrjDoc.Tasks.Add

            NewTask.Name = PrjName
            NewTask.Start = DataIniz.Date
            NewTask.Finish = DataFin.Date
            ' Setting Estimated to False marks the new task's duration as firm, not estimated.
            NewTask.Estimated = False
            NewTask.Notes = Note

            Dim DataAssign As Date = DataIniz
            ' An unknown initials string gives -1, and the task is then created without any
            ' assignment.
            Dim ResourceID As Integer = Project_GetResourceID(ResourceInitials)
            If Not ResourceID = -1 Then
                NewTask.Assignments.Add(NewTask.ID, ResourceID)
            End If


            ' The hours are booked through a lookup by name, which returns the first task with
            ' that name. If an older task shares the name, that one receives the hours and not the
            ' new task.
            Project_SetOrePianificate(ResourceInitials, PrjName, DataAssign, OrePianificate)

        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Builds the list of open assignments for one resource, each paired with the hours worked on
    ''' DataLav. Entries with Weight -1 carry a message instead of a task.
    ''' </summary>
    Public Function Project_GetTask_PlannerJob(ResourceInitials As String, Optional DataLav As Date = #12/30/1999#) As Collection

        Project_GetTask_PlannerJob_Error = False

        Dim CITaskAssign As New Collection
        ClearCollection(CITaskAssign)

        Try

            Dim ProjectNumber As Long = 1

            Dim ResourceID As Long = Project_GetResourceID(ResourceInitials)

            ' Initials not found in the project return an empty collection without any message
            ' entry.
            If ResourceID = -1 Then Return CITaskAssign

            Dim ElemTaskAssign As New OFFICE_PROJECT_TaskJob

            Dim Knwon As Boolean = False
            Dim TaskFounded As Boolean = False

            Dim PrjDoc = OBJPROJECT.Projects(ProjectNumber)
            For Each Resource In PrjDoc.Resources
                If Conv(Resource.ID, VariantType.Long, "") = Conv(ResourceID, VariantType.Long, "") Then

                    Knwon = True

                    For Each PrjTaskAssign In Resource.Assignments

                        ' Only assignments under 100 percent work complete are listed; finished
                        ' ones are skipped.
                        If PrjTaskAssign.PercentWorkComplete < 100 Then

                            TaskFounded = True

                            Dim OreLavorativeTask As Double = 0
                            Dim TaskDateStart As Date = Conv(PrjTaskAssign.Start, VariantType.Date, "")
                            Dim TaskDateFinish As Date = Conv(PrjTaskAssign.Finish, VariantType.Date, "")
                            ' Fallback hours before reading Project: 8 when DataLav falls within
                            ' the assignment and is neither a holiday nor a Saturday, else 0. For
                            ' a Monday-to-Friday assignment and DataLav on Wednesday, the fallback
                            ' is 8.
                            If TaskDateStart.Date <= DataLav.Date And TaskDateFinish.Date >= DataLav.Date Then
                                If Not IsFestivo(DataLav.Date) And DataLav.Date.DayOfWeek <> DayOfWeek.Saturday Then
                                    OreLavorativeTask = 8
                                End If
                            End If

                            Try

                                Dim ProjectTaskTimeSpent As String

                                If DataLav = #12/31/2006# And ResourceInitials = "00072" Then
                                    Dim A As String = ""
                                End If

                                ' Reads one day of timescale data, from DataLav to DataLav, and
                                ' takes the value of its first item.
                                ProjectTaskTimeSpent = PrjTaskAssign.TimeScaleData(DataLav.Date, DataLav.Date, 8, 4, 1).Item(1).Value

                                If ProjectTaskTimeSpent <> "" Then
                                    Dim A As String = ""
                                End If

                                ' The value is divided by 60, so a reading of 240 becomes 4 hours
                                ' and replaces the fallback.
                                OreLavorativeTask = Conv(Conv(ProjectTaskTimeSpent, VariantType.Single, "") / 60, VariantType.Single, "")
                            Catch ex As Exception
                                Project_GetTask_PlannerJob_Error = True
                                ' When the read fails, the error flag is set. Past dates are
                                ' forced to 0 hours, while today or later keep the 8-hour
                                ' fallback.
                                If DataLav.Date < Now.Date Then
                                    OreLavorativeTask = 0
                                End If
                            End Try

                            ElemTaskAssign.Task = PrjTaskAssign.TaskName
                            ElemTaskAssign.Weight = OreLavorativeTask
                            CITaskAssign.Add(ElemTaskAssign)

                        End If

                    Next


                End If
            Next

            ' Reached only when the initials mapped to an ID that none of the resources carries;
            ' the message is added as a Weight -1 entry.
            If Knwon = False Then
                ElemTaskAssign.Task = "L'utente con iniziali " + Conv(ResourceInitials, VariantType.String, "") + " non e' censito in Microsoft Project."
                ElemTaskAssign.Weight = -1
                CITaskAssign.Add(ElemTaskAssign)
            End If

            ' Adds the no-activity message whenever no open assignment was found, so it can appear
            ' together with the unknown-user entry.
            If TaskFounded = False Then
                ElemTaskAssign.Task = "Nessuna attività programmata"
                ElemTaskAssign.Weight = -1
                CITaskAssign.Add(ElemTaskAssign)
            End If

        Catch ex As Exception
        End Try

        Return CITaskAssign

    End Function


    ''' <summary>
    ''' Adds planned minutes on one day to the resource's assignment on the named task, then saves
    ''' the project. Returns True only once a save succeeds.
    ''' </summary>
    Public Function Project_SetOrePianificate(ResourceInitials As String, TaskName As String, DataLav As Date, OrePianificate As Double) As Boolean

        Dim ProjectNumber As Long = 1

        Dim ResourceID As Long = Project_GetResourceID(ResourceInitials)
        If ResourceID = -1 Then
            Return False
        End If

        ' A task name that is not found gives -1, which no assignment's TaskID matches, so the
        ' method ends with False.
        Dim TaskID As Long = Project_GetTaskID(TaskName)


        Dim PrjDoc = OBJPROJECT.Projects(ProjectNumber)
        For Each Resource In PrjDoc.Resources
            If Conv(Resource.ID, VariantType.Long, "") = Conv(ResourceID, VariantType.Long, "") Then
                For Each TaskAssign In Resource.Assignments
                    If Conv(TaskAssign.TaskID, VariantType.Long, "") = Conv(TaskID, VariantType.Long, "") Then
                        Try
                            ' One-day timescale data for DataLav, created with every argument
                            ' given except the third.
                            Dim TimeScaleDataVariable = TaskAssign.TimeScaleData(Conv(DataLav, VariantType.Date, ""), Conv(DataLav, VariantType.Date, ""), , 4)
                            ' Hours are turned into minutes before rounding; 7.5 planned hours
                            ' pass 450 to Arrotonda.
                            Dim ArrotondaMinuti_OrePianificate As Integer = Arrotonda(OrePianificate * 60, 1, False)
                            TimeScaleDataVariable.Add(ArrotondaMinuti_OrePianificate, 1)
                        Catch ex As Exception
                            ' A failed add shows a warning but still goes on to save the project.
                            Messaggio(Traduci("Attenzione !!", GlobalLanguage.Automatic, True, True, False) & vbCrLf & "Il file " & FileName & " potrebbe non contenere le informazioni salvate.", "", True, False, False)
                            Debug.Write("Attenzione BUG : Se si sta usando Project 2000 (MSProject 9.0) non può essere caricato 0 come minuti lavorati. Caricare 0.000001")
                        End Try
                        Try
                            ' Returns at the first assignment on that task after a good save. A
                            ' failed save is swallowed and the search continues, ending in False
                            ' if no later save succeeds.
                            OBJPROJECT.FileSave()
                            Return True
                        Catch ex As Exception
                            Dim A As String = ""
                        End Try
                    End If
                Next
            End If
        Next

        Return False

    End Function


    ''' <summary>
    ''' Overwrites the worked minutes of one day for the resource's assignment on the named task and
    ''' saves. It returns True after the first good save and False for unknown initials or when no
    ''' assignment matches.
    ''' </summary>
    Public Function Project_SetOreLavorate(ResourceInitials As String, TaskName As String, DataLav As Date, OreLavorate As Double) As Boolean

        Dim ProjectNumber As Long = 1

        Dim ResourceID As Long = Project_GetResourceID(ResourceInitials)
        Dim TaskID As Long = Project_GetTaskID(TaskName)
        If ResourceID = -1 Then
            Return False
        End If


        Dim PrjDoc = OBJPROJECT.Projects(ProjectNumber)
        For Each Resource In PrjDoc.Resources
            If Conv(Resource.ID, VariantType.Long, "") = Conv(ResourceID, VariantType.Long, "") Then
                For Each TaskAssign In Resource.Assignments
                    If Conv(TaskAssign.TaskID, VariantType.Long, "") = Conv(TaskID, VariantType.Long, "") Then
                        ' 2.5 hours become 150 minutes before rounding.
                        Dim ProjectTaskTimeSpent As Single = Arrotonda(OreLavorate * 60, 1, False)
                        Try
                            ' Writes straight into the first item of that day's timescale data,
                            ' replacing any earlier value instead of adding to it.
                            TaskAssign.TimeScaleData(Conv(DataLav, VariantType.Date, ""), Conv(DataLav, VariantType.Date, ""), 10, 4, 1).Item(1).Value = ProjectTaskTimeSpent
                        Catch ex As Exception
                            Try
                                ' If writing 0 fails, it is retried as 0.000001. Any other failed
                                ' value only writes a debug message, and the project is still
                                ' saved below.
                                If ProjectTaskTimeSpent = 0 Then
                                    TaskAssign.TimeScaleData(Conv(DataLav, VariantType.Date, ""), Conv(DataLav, VariantType.Date, ""), 10, 4, 1).Item(1).Value = 0.000001
                                Else
                                    Dim Disabilita As Boolean = False
                                    Debug.Write("Attenzione BUG : Se si sta usando Project 2000 (MSProject 9.0) non può essere caricato 0 come minuti lavorati. Caricare 0.000001")
                                End If
                            Catch ex2 As Exception
                            End Try
                        End Try
                        Try
                            OBJPROJECT.FileSave()
                            Return True
                        Catch ex As Exception
                            Dim A As String = ""
                        End Try
                    End If
                Next
            End If
        Next

        Return False

    End Function


    ''' <summary>
    ''' Returns the ID of the first resource whose Initials equals the argument exactly, or -1 when
    ''' none matches or the project cannot be read. Callers treat -1 as not found.
    ''' </summary>
    Private Function Project_GetResourceID(ResourceInitials As String) As Long

        Dim ProjectNumber As Long = 1

        Try
            Dim PrjDoc = OBJPROJECT.Projects.Item(ProjectNumber)
            For Each Resource In PrjDoc.Resources
                Try
                    If Conv(Resource.Initials, VariantType.String, "") = Conv(ResourceInitials, VariantType.String, "") Then
                        Return Conv(Resource.ID, VariantType.Empty, "")
                    End If
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try
        Return -1

    End Function


    ''' <summary>
    ''' Returns the ID of the first task whose name exactly equals TaskName, or -1. Duplicate names
    ''' therefore always resolve to the earliest task.
    ''' </summary>
    Private Function Project_GetTaskID(TaskName As String) As Long

        Dim ProjectNumber As Long = 1

        Try
            Dim PrjDoc = OBJPROJECT.Projects.Item(ProjectNumber)
            For Each Task In PrjDoc.Tasks
                Try
                    If Conv(Task.Name, VariantType.String, "") = Conv(TaskName, VariantType.String, "") Then
                        Return Conv(Task.ID, VariantType.Empty, "")
                    End If
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try
        Return -1

    End Function


End Class
