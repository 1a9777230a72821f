' Wraps FtpWebRequest to download, upload, list, delete and create items on an FTP server, with
' each public method building a fresh request from a URL and returning True on success or, for
' List, the listing text. All methods reuse the shared ftpRequest and ftpResponse fields, so each
' call overwrites what the previous call left there. Failures of the caught exception types are
' not rethrown; they go to ScriviErrore, which writes to the console and reports through Errore.
' DeleteDir combines List, DeleteFile and itself recursively to empty a directory before removing
' it.
Imports System.IO
Imports System.Net

Public Class FtpCommand

	Dim ftpRequest As FtpWebRequest = Nothing
	Dim ftpResponse As FtpWebResponse = Nothing
	''' <summary>
	''' Stays Nothing unless the constructor receives both a non-empty user name and password;
	''' requests then go out without explicit credentials.
	''' </summary>
	Dim Credentials As NetworkCredential = Nothing

	Public Sub New(Optional ByVal Username As String = "", Optional ByVal Password As String = "")
		If Username <> "" And Password <> "" Then
			Try
				Credentials = New NetworkCredential(Username, Password)
			Catch ex As Exception
			End Try
		End If
	End Sub


	''' <summary>
	''' Prints the exception message, then reports it twice through Errore with the same ErrInt
	''' code, appending MsgPlus to the message text.
	''' </summary>
	Private Sub ScriviErrore(ex As Exception, Optional MsgPlus As String = "")
		Console.WriteLine(ex.Message)
		Dim Err As New Errore
		Err.ManagedInternalError("", Me.ToString, ErrInt.Stream_Nowrite, ex.Message & " " & MsgPlus, Nothing, False)
		Err.UnExpectedError(ErrInt.Stream_Nowrite, ex.Message & " " & MsgPlus, Nothing, True, False)
	End Sub


	Public Function Download(ByVal downloadUrl As String, Optional ByVal fileName As String = "") As Boolean
		Dim Esito As Boolean = False
		Dim ftpStream As Stream = Nothing
		Dim localFileStream As FileStream = Nothing
		Dim ft As StreamReader = Nothing

		Try
			'客户端请求
			ftpRequest = DirectCast(FtpWebRequest.Create(downloadUrl), FtpWebRequest)
			ftpRequest.Credentials = Credentials
			ftpResponse = DirectCast(ftpRequest.GetResponse(), FtpWebResponse) '客户端响应
			ftpStream = ftpResponse.GetResponseStream()
			If fileName = "" Then
				fileName = APPLICATION_PATH & "\" & Path.GetFileName(ftpRequest.RequestUri.AbsolutePath)
			End If


			'流操作
			If fileName.Length = 0 Then
				ft = New StreamReader(ftpStream)
				Console.WriteLine(ft.ReadToEnd)

			Else
				localFileStream = File.Create(fileName)
				' VB array bounds are upper indexes, so this buffer holds 1025 bytes; the loop
				' copies until Read returns 0 at end of stream.
				Dim byteBuffer As [Byte]() = New [Byte](1024) {}
				While True
					Dim bytesRead As Integer = ftpStream.Read(byteBuffer, 0, byteBuffer.Length)
					If bytesRead = 0 Then
						Exit While
					End If
					localFileStream.Write(byteBuffer, 0, bytesRead)
				End While

			End If

			Console.WriteLine("Download complete.")

			Esito = True
		Catch ex As System.UriFormatException
			ScriviErrore(ex)
		Catch ex As WebException
			ScriviErrore(ex)
		Catch ex As IOException
			ScriviErrore(ex)
		Finally
			' Closing the StreamReader also closes the response stream it wraps, so ftpStream is
			' closed directly only when no reader was made.
			If Not (ft Is Nothing) Then
				ft.Close()
			ElseIf Not (ftpStream Is Nothing) Then
				ftpStream.Close()
			End If
			If Not (localFileStream Is Nothing) Then
				localFileStream.Close()
			End If
		End Try
		Return Esito
	End Function

	''' <summary>
	''' Streams a local file to uploadUrl in chunks. A missing local file raises an IOException
	''' subtype from File.Open, which is caught and reported with the URL.
	''' </summary>
	Public Function Upload(ByVal fileName As String, ByVal uploadUrl As String) As Boolean
		Dim Esito As Boolean = False
		Dim requestStream As Stream = Nothing
		Dim fileStream As FileStream = Nothing
		Try
			ftpRequest = DirectCast(FtpWebRequest.Create(uploadUrl), FtpWebRequest)
			ftpRequest.Credentials = Credentials
			ftpRequest.Method = WebRequestMethods.Ftp.UploadFile
			ftpRequest.Proxy = Nothing
			fileStream = File.Open(fileName, FileMode.Open)
			requestStream = ftpRequest.GetRequestStream()
			Dim buffer As Byte() = New Byte(1024) {}
			While True
				Dim bytesRead As Integer = fileStream.Read(buffer, 0, buffer.Length)
				If bytesRead = 0 Then
					Exit While
				End If
				requestStream.Write(buffer, 0, bytesRead)
			End While
			'Grab Response
			requestStream.Close()
			ftpResponse = DirectCast(ftpRequest.GetResponse(), FtpWebResponse)
			Console.WriteLine("Upload complete.")
			Esito = True

		Catch ex As UriFormatException
			ScriviErrore(ex, "Verificare le credenziali per l'invio di " & uploadUrl)
		Catch ex As IOException
			ScriviErrore(ex, "Verificare le credenziali per l'invio di " & uploadUrl)
		Catch ex As WebException
			ScriviErrore(ex, "Verificare le credenziali per l'invio di " & uploadUrl)
		Finally
			If Not ftpResponse Is Nothing Then
				ftpResponse.Close()
			End If
			If Not (fileStream Is Nothing) Then
				fileStream.Close()
			End If
			If Not (requestStream Is Nothing) Then
				requestStream.Close()
			End If
		End Try
		Return Esito
	End Function

	''' <summary>
	''' Sends the whole byte array in one Write instead of reading from disk; otherwise follows the
	''' same request, close and response order as Upload.
	''' </summary>
	Public Function UploadByte(buffer As Byte(), ByVal uploadUrl As String) As Boolean
		Dim Esito As Boolean = False
		Dim requestStream As Stream = Nothing
		Dim fileStream As FileStream = Nothing
		Try
			ftpRequest = DirectCast(FtpWebRequest.Create(uploadUrl), FtpWebRequest)
			ftpRequest.Credentials = Credentials
			ftpRequest.Method = WebRequestMethods.Ftp.UploadFile
			ftpRequest.Proxy = Nothing
			requestStream = ftpRequest.GetRequestStream()

			requestStream.Write(buffer, 0, buffer.Length)
			'Grab Response
			requestStream.Close()
			ftpResponse = DirectCast(ftpRequest.GetResponse(), FtpWebResponse)
			Console.WriteLine("Upload complete.")
			Esito = True

		Catch ex As UriFormatException
			ScriviErrore(ex)
		Catch ex As IOException
			ScriviErrore(ex)
		Catch ex As WebException
			ScriviErrore(ex)
		Finally
			If Not ftpResponse Is Nothing Then
				ftpResponse.Close()
			End If
			If Not (fileStream Is Nothing) Then
				fileStream.Close()
			End If
			If Not (requestStream Is Nothing) Then
				requestStream.Close()
			End If
		End Try
		Return Esito
	End Function

	''' <summary>
	''' On success returns the detailed listing followed by vbCrLf; on a URI or web error returns "e
	''' " plus the message instead, so callers cannot tell failure from the return type alone.
	''' </summary>
	Public Function List(ByVal listUrl As String) As String
		Dim Esito As Boolean = False
		Dim Risultato As String = ""
		Dim ft As StreamReader = Nothing
		Try
			ftpRequest = DirectCast(FtpWebRequest.Create(listUrl), FtpWebRequest)
			ftpRequest.Credentials = Credentials
			ftpRequest.Method = WebRequestMethods.Ftp.ListDirectoryDetails
			ftpResponse = DirectCast(ftpRequest.GetResponse(), FtpWebResponse)
			ft = New StreamReader(ftpResponse.GetResponseStream())
			Risultato &= ft.ReadToEnd() & vbCrLf
			Console.WriteLine("List complete.")
			Esito = True
		Catch ex As System.UriFormatException
			Risultato &= "e " & ex.Message & vbCrLf
			ScriviErrore(ex)
		Catch ex As WebException
			Risultato &= "e " & ex.Message & vbCrLf
			ScriviErrore(ex)
		Finally
			If Not (ft Is Nothing) Then
				ft.Close()
			End If
		End Try
		Return Risultato
	End Function

	Public Function DeleteFile(ByVal downloadUrl As String, ByVal fileName As String) As Boolean
		Dim Esito As Boolean = False
		If fileName = "" Then Return False

		Try
			Dim fullName As String = downloadUrl & fileName
			ftpRequest = DirectCast(FtpWebRequest.Create(fullName), FtpWebRequest)
			ftpRequest.Credentials = Credentials
			ftpRequest.Method = WebRequestMethods.Ftp.DeleteFile
			ftpResponse = DirectCast(ftpRequest.GetResponse(), FtpWebResponse)
			Console.WriteLine("Delete complete.")
			Esito = True
		Catch ex As System.UriFormatException
			ScriviErrore(ex)
		Catch ex As WebException
			ScriviErrore(ex)
		Catch ex As IOException
			ScriviErrore(ex)
		Finally
			If Not ftpResponse Is Nothing Then
				ftpResponse.Close()
			End If
		End Try
		Return Esito
	End Function

	''' <summary>
	''' Empties the directory first, deleting files and recursing into subdirectories, so it is
	''' empty when RemoveDirectory is sent.
	''' </summary>
	Public Function DeleteDir(ByVal downloadUrl As String, ByVal DirName As String) As Boolean
		Dim Esito As Boolean = False
		If DirName = "" Then Return False

		' A separate instance is used so its ftpResponse shows whether this listing alone got a
		' response.
		Dim O As New FtpCommand(Credentials.UserName, Credentials.Password)
		Dim Lista As String = O.List(downloadUrl & DirName)
		Dim NRow As Integer = NRigheCampoMemo(Lista)
		' If List failed before any response, Lista holds only error text, so no rows are parsed.
		If O.ftpResponse Is Nothing Then NRow = 0
		For k As Integer = 1 To NRow
			Dim Riga As String = CStr(Conv(RigaCampoMemo(Lista, k), VariantType.String, ""))
			Dim Dr As Boolean = False
			'22/07/2014 09:40         <DIR>          UploadF

			If InStr(Riga, "<DIR>") > 0 Then Dr = True
			' The entry name is taken from column 40 onward, matching the fixed-width layout of
			' the sample row above; rows in another layout would yield wrong names.
			Dim NomeFile As String = Mid(CStr(Conv(Riga, VariantType.String, "")), 40)
			If Conv(NomeFile, VariantType.String, "") <> "" Then
				If Dr Then
					Dim Ftp3 As New FtpCommand(Credentials.UserName, Credentials.Password)
					' Each subdirectory is handled by a new instance, so the recursion does not
					' disturb O or this instance's request fields.
					Ftp3.DeleteDir(downloadUrl, DirName & "/" & NomeFile)
				Else
					O.DeleteFile(downloadUrl, DirName & "/" & NomeFile)
				End If
			End If
		Next
		DoEvents()

		Try
			Dim fullName As String = downloadUrl & DirName
			ftpRequest = DirectCast(FtpWebRequest.Create(fullName), FtpWebRequest)
			ftpRequest.Credentials = Credentials
			ftpRequest.Method = WebRequestMethods.Ftp.RemoveDirectory
			ftpResponse = DirectCast(ftpRequest.GetResponse(), FtpWebResponse)
			Console.WriteLine(ftpResponse.StatusDescription)
			Esito = True
		Catch ex As System.UriFormatException
			ScriviErrore(ex)
		Catch ex As WebException
			ScriviErrore(ex)
		Catch ex As IOException
			ScriviErrore(ex)
		Finally
			If Not ftpResponse Is Nothing Then
				ftpResponse.Close()
			End If
		End Try
		Return Esito
	End Function

	''' <summary>
	''' Builds the new directory's URL by concatenation like DeleteFile; an empty DirName returns
	''' False without contacting the server.
	''' </summary>
	Public Function AddDir(ByVal downloadUrl As String, ByVal DirName As String) As Boolean
		Dim Esito As Boolean = False
		If DirName = "" Then Return False

		Try
			Dim fullName As String = downloadUrl & DirName
			ftpRequest = DirectCast(FtpWebRequest.Create(fullName), FtpWebRequest)
			ftpRequest.Credentials = Credentials
			ftpRequest.Method = WebRequestMethods.Ftp.MakeDirectory
			ftpResponse = DirectCast(ftpRequest.GetResponse(), FtpWebResponse)
			Console.WriteLine(ftpResponse.StatusDescription)
			Esito = True
		Catch ex As System.UriFormatException
			ScriviErrore(ex)
		Catch ex As WebException
			ScriviErrore(ex)
		Catch ex As IOException
			ScriviErrore(ex)
		Finally
		End Try
		Return Esito
	End Function

End Class
