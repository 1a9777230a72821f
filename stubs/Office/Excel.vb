' Stand-in for Microsoft Excel, a host program that IxleTro.MSOffice drives through COM
' (CreateObject("Excel.Application")). It is not Excel: workbooks are grids of cell values kept in
' memory and saved as tab-separated text (sheet, row, column, value), and only the members that
' MSOffice calls are here. Formatting is accepted and not kept.
Imports System.Runtime.InteropServices

Namespace Excel

    <ProgId("Excel.Application")>
    Public Class Application
        Public Visible As Boolean
        Public ReadOnly Workbooks As New Workbooks

        Public Sub Quit()
            Workbooks.List.Clear()
        End Sub
    End Class

    Public Class Workbooks
        Friend ReadOnly List As New List(Of Workbook)

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As Workbook
            Get
                Return List(Index - 1)
            End Get
        End Property

        ''' <summary>A new workbook, with the sheets and values of Template when given.</summary>
        Public Function Add(Optional Template As Object = Nothing) As Workbook
            Dim WB As New Workbook(Me)
            If Template Is Nothing Then
                WB.Worksheets.Add()
            Else
                For Each Line As String In IO.File.ReadAllLines(CStr(Template))
                    Dim F() As String = Line.Split(ControlChars.Tab)
                    Dim WS As Worksheet = WB.Worksheets.Find(F(0))
                    If WS Is Nothing Then
                        WS = WB.Worksheets.Add()
                        WS.Name = F(0)
                    End If
                    If F.Length = 4 Then WS.Values((CInt(F(1)), CInt(F(2)))) = F(3).Replace("\n", vbLf).Replace("\t", ControlChars.Tab)
                Next
            End If
            List.Add(WB)
            Return WB
        End Function

        Public Function Open(Filename As String) As Workbook
            Return Add(Filename)
        End Function
    End Class

    Public Class Workbook
        Private ReadOnly Owner As Workbooks
        Public ReadOnly Worksheets As New Sheets

        Friend Sub New(Owner As Workbooks)
            Me.Owner = Owner
        End Sub

        Public Sub SaveAs(Filename As String)
            Dim Lines As New List(Of String)
            For Each WS As Worksheet In Worksheets.List
                Lines.Add(WS.Name)
                For Each KV In WS.Values
                    Lines.Add(WS.Name & vbTab & KV.Key.Item1 & vbTab & KV.Key.Item2 & vbTab & CStr(KV.Value).Replace(ControlChars.Tab, "\t").Replace(vbCr, "").Replace(vbLf, "\n"))
                Next
            Next
            IO.File.WriteAllLines(Filename, Lines)
        End Sub

        ''' <summary>
        ''' Excel's Close saves the workbook first when SaveChanges is True, but this stub ignores
        ''' SaveChanges and only drops the workbook from its Workbooks, so nothing reaches disk
        ''' unless SaveAs was called before.
        ''' </summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing)
            Owner.List.Remove(Me)
        End Sub
    End Class

    Public Class Sheets
        Friend ReadOnly List As New List(Of Worksheet)

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>By position from 1 or by name; an unknown name throws, as Excel does.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Worksheet
            Get
                If TypeOf Index Is String Then
                    Dim WS As Worksheet = Find(CStr(Index))
                    If WS Is Nothing Then Throw New ArgumentException("Worksheet not found: " & CStr(Index))
                    Return WS
                End If
                Return List(CInt(Index) - 1)
            End Get
        End Property

        Friend Function Find(Name As String) As Worksheet
            Return List.Find(Function(W) String.Equals(W.Name, Name, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>A new sheet before Before, after After, or else last.</summary>
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing) As Worksheet
            Dim WS As New Worksheet(Me)
            Dim N As Integer = List.Count + 1
            While Find("Sheet" & N) IsNot Nothing
                N += 1
            End While
            WS.Name = "Sheet" & N
            ' Without Before or After, Excel inserts the new sheet before the active sheet, but
            ' this stub always appends it at the end.
            Dim Pos As Integer = List.Count
            If TypeOf Before Is Worksheet Then Pos = List.IndexOf(DirectCast(Before, Worksheet))
            If TypeOf After Is Worksheet Then Pos = List.IndexOf(DirectCast(After, Worksheet)) + 1
            List.Insert(Pos, WS)
            Return WS
        End Function
    End Class

    Public Class Worksheet
        Private ReadOnly Owner As Sheets
        Public Name As String
        Public ReadOnly PageSetup As New PageSetup
        Public ReadOnly Columns As New Columns
        Friend ReadOnly Values As New SortedDictionary(Of (Integer, Integer), Object)

        Friend Sub New(Owner As Sheets)
            Me.Owner = Owner
        End Sub

        ''' <summary>Excel keeps at least one sheet in a workbook.</summary>
        Public Sub Delete()
            If Owner.List.Count = 1 Then Throw New InvalidOperationException("A workbook must contain at least one visible worksheet.")
            Owner.List.Remove(Me)
        End Sub

        Public Function Cells(Row As Integer, Col As Integer) As Range
            Return New Range(Me, Row, Col)
        End Function

        ''' <summary>A range by address such as "B3" or "A1:C4"; it reads and writes its first cell.</summary>
        Public Function Range(Address As String) As Range
            Dim M = Text.RegularExpressions.Regex.Match(UCase(Address), "^\$?([A-Z]+)\$?(\d+)")
            Dim Col As Integer = 0
            For Each Ch As Char In M.Groups(1).Value
                Col = Col * 26 + (AscW(Ch) - 64)
            Next
            Return New Range(Me, CInt(M.Groups(2).Value), Col)
        End Function
    End Class

    Public Class Range
        Private ReadOnly Sheet As Worksheet
        Private ReadOnly Row, Col As Integer
        Public ReadOnly Font As New Font
        Public ReadOnly Interior As New Interior
        Public ColumnWidth As Double

        Friend Sub New(Sheet As Worksheet, Row As Integer, Col As Integer)
            Me.Sheet = Sheet : Me.Row = Row : Me.Col = Col
        End Sub

        Public Property Value As Object
            Get
                Dim V As Object = Nothing
                Sheet.Values.TryGetValue((Row, Col), V)
                Return V
            End Get
            Set(V As Object)
                If V Is Nothing OrElse CStr(V) = "" Then Sheet.Values.Remove((Row, Col)) Else Sheet.Values((Row, Col)) = V
            End Set
        End Property

        Public Sub BorderAround()
        End Sub

        Public Function Borders(Index As Integer) As Border
            Return New Border
        End Function
    End Class

    Public Class Font
        Public Bold As Boolean
    End Class

    Public Class Interior
        Public Color As Object
    End Class

    Public Class Border
        Public Color As Object
    End Class

    Public Class PageSetup
        Public Orientation As Integer
    End Class

    Public Class Columns
        Public Sub AutoFit()
        End Sub
    End Class

End Namespace
