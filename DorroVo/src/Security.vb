''' <summary>
''' Signed files (CMS envelopes, .p7m) as the e-invoice import receives them.
''' </summary>
Public Module Security

	''' <summary>
	''' Writes the content signed in FileP7M to FileXML. A file that is not a signed envelope
	''' writes nothing: the caller tests whether FileXML exists.
	''' </summary>
	Public Sub ExtractXmlFromP7M(ByVal FileP7M As String, ByVal FileXML As String)

		Try
			Dim cms As New SignedCms()
			cms.Decode(File.ReadAllBytes(FileP7M))
			File.WriteAllBytes(FileXML, cms.ContentInfo.Content)
		Catch ex As Exception
		End Try

	End Sub

End Module
