' Converts one worksheet of an Excel workbook into a semicolon-separated text file, reading each
' cell through MsOffice_OOXML and collecting one line per row. Columns listed in iAL_ColDateFormat
' are read as dates. If the caller passes no such list, row 1 headers starting with "DATA " supply
' it for later rows. Returns 0 on success, 1 when the input file is missing and 99 on any error.
Imports System
Imports System.Collections
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet
Imports ClsB_Base

Public Module MsOffice_OOXML_Module


  Public Function ConvertFile_XLSX2CSV(ByVal FileXLSXInput As String, Optional ByVal FileCSVOutput As String = "", Optional ByVal MaxRow As Int32 = 9999, Optional ByVal MaxCol As Int32 = 100,
                                       Optional ByVal iSheetName As String = "", Optional ByVal iAL_ColDateFormat As ArrayList = Nothing) As Int32
    Try
      ' The match ignores case, so "Book.xlsx" becomes "Book.CSV".
      If FileCSVOutput = "" Then FileCSVOutput = Replace(FileXLSXInput, ".XLSX", ".CSV", 1, -1, CompareMethod.Text)
      If ClsB_Base.IO.IOExist(FileXLSXInput) = False Then Return 1
      Dim xlsx As New MsOffice_OOXML(FileXLSXInput, False)
      Dim AL As New ArrayList
      For R As Int32 = 1 To MaxRow
        Dim Lin As String = ""
        Dim LinHasData As Boolean = False
        For C As Int32 = 1 To MaxCol
          Dim S As String = CStr(Conv(xlsx.Excel_GetCellValue(R, C, iSheetName, VariantType.Empty), VariantType.String, ""))
          Try
            If iAL_ColDateFormat IsNot Nothing Then
              For Each Col As Int32 In iAL_ColDateFormat
                If C = Col Then S = CStr(Conv(Conv(xlsx.Excel_GetCellValue(R, C, iSheetName, VariantType.Date), VariantType.Date, ""), VariantType.String, ""))

              Next
            End If
          Catch ex As Exception
          End Try

          ' "01/01/1900" is treated like an empty cell, so such a row can still end the read.
          If S <> "" And S <> "01/01/1900" Then LinHasData = True
          ' A value holding the separator is quoted, with its own quotes doubled.
          If S.Contains(";") Then S = """" & S.Replace("""", """""") & """"
          Lin += S & ";"

        Next
        '*** STOP READ EXCEL UNTIL NEXT EMPTY LINE: START
        If MaxRow = 9999 Then
          ' With the default MaxRow, the first row without data after row 3 stops the read, and
          ' that row is not written.
          If LinHasData = False Then
            If R > 3 Then
              Exit For
            End If
          End If
        End If
        '*** SVUOTA COLONNE SENZA VALORE
        If MaxCol >= 100 Then
          ' Trailing separators are cut down to one: "a;b;;;" finds "b" at position 3 and keeps
          ' "a;b;".
          For C As Int32 = Lin.Length To 1 Step -1
            If Mid(Lin, C, 1) <> ";" Then
              Lin = Mid(Lin, 1, C + 1)
              Exit For
            End If
          Next
        End If

        AL.Add(Lin)
        Try
          ' This runs after row 1 is already written, so date reading only applies from row 2.
          If R = 1 And iAL_ColDateFormat Is Nothing Then   'condizione iAL_ColDateFormat Is Nothing
            iAL_ColDateFormat = New ArrayList      'cerca intestazioni con DATA 
            For C As Int32 = 1 To MaxCol
              Dim S As String = CStr(Conv(xlsx.Excel_GetCellValue(R, C, iSheetName, VariantType.Empty), VariantType.String, ""))
              If UCase(Mid(S, 1, 5)) = "DATA " Then
                iAL_ColDateFormat.Add(C)
              End If
            Next
            If iAL_ColDateFormat.Count = 0 Then iAL_ColDateFormat = Nothing
          End If
        Catch ex As Exception
          Dim Errore As String = ""
        End Try

      Next
      ' The workbook is closed before the CSV is written.
      xlsx.Close(False)
      ClsB_Base.IO.IOWriteTextFile(FileCSVOutput, AL, False, False)
      Return 0
    Catch ex As Exception
      Return 99
    End Try
  End Function

End Module
