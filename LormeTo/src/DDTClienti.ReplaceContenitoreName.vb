' Replaces one container name with another in Print_DetailHeader, after giving both names the same
' fixed length.
Imports ClsB_Base
Imports ClsB_Base.[Global]
Partial Public Class DDTClienti
  Inherits LormeTo.Documenti
  Private Sub ReplaceContenitoreName(ByVal NC1 As String, ByVal GC As String)
    If Conv(NC1, VariantType.String, "") <> Conv(GC, VariantType.String, "") Then
      ' LName ends as the longer length, e.g. 5 for "BOX" and "PALET", so both converted names
      ' share it.
      Dim LName As Integer = 0
      If NC1.Length > LName Then LName = NC1.Length
      If GC.Length > LName Then LName = GC.Length
      Dim GC1 As String = ConvSSFixedLength(GC, LName, False)
      Dim NC2 As String = ConvSSFixedLength(NC1, LName, False)
      If Conv(GC, VariantType.String, "") <> "" Then
        Print_DetailHeader = Print_DetailHeader.Replace(GC1, NC2)
      End If
    End If
  End Sub
End Class
