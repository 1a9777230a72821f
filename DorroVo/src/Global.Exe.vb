Imports VB = Microsoft.VisualBasic
Imports System.Diagnostics
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Checksum
Imports System.IO
Imports ClsB_Base

Public Module Zip

#Region "Funzioni di ZIP"

#Region "Directory"

	''' <summary>
	''' Comprime una directory in un file ZIP
	''' </summary>
	''' <remarks>Comprime una directory in un file ZIP</remarks>
	Public ZipDirectory_ARGS As String = ""
	Public Function ZipDirectory(ByVal FileName As String, ByVal Path As String,
										 Optional ByVal InteraAlberatura As Boolean = False,
										 Optional ByVal iPassword As String = "",
										 Optional ByVal iCaratteriInternazionali As Boolean = False) As Integer

		If iCaratteriInternazionali Then ZipStrings.CodePage = Global.System.Text.Encoding.UTF8.CodePage

		If VerificaPresenzaSharpZipLib() = False Then Return 932
		If File.Exists(FileName) Then	'Se il file di destinazione già esiste...
			Return ErrInt.ZipFile_AlreadyExist
		End If

		If Directory.Exists(Path) = False Then
			Return ErrInt.Directory_NotFound
		End If


		'Ricavo il disco della directory sorgente
		Dim strDiskPartenza As String = ""
		If InteraAlberatura Then
			If Mid(Path, 2, 1) = ":" Then strDiskPartenza = Mid(Path, 1, 2) & "\"
		Else
			strDiskPartenza = Path
			If VB.Right(strDiskPartenza, 1) <> "\" Then strDiskPartenza = strDiskPartenza & Global.System.IO.Path.DirectorySeparatorChar
		End If


		Dim astrFiles() As String = Directory.GetFiles(Path)
		Dim astrDirs() As String = Directory.GetDirectories(Path)

		Dim crc As New ICSharpCode.SharpZipLib.Checksum.Crc32
		Dim strmZipOutputStream As ZipOutputStream

		strmZipOutputStream = New ZipOutputStream(File.Create(FileName))

		' Compression Level: 0-9
		' 0: no(Compression)
		' 9: maximum compression
		strmZipOutputStream.SetLevel(6)

		' Specify the Password (optional) only if you
		' wish to use encryption.
		If Conv(iPassword, VariantType.String, "") <> "" Then strmZipOutputStream.Password = Conv(iPassword, VariantType.String, "")

		' Compress the files
		Dim strFile As String
		For Each strFile In astrFiles

			Dim strmFile As FileStream = File.OpenRead(strFile)
			Dim abyBuffer(strmFile.Length - 1) As Byte
			Dim ZipFileName As String = strFile
			If strDiskPartenza <> "" Then ZipFileName = ZipFileName.Replace(strDiskPartenza, "")
			strmFile.Read(abyBuffer, 0, abyBuffer.Length)

			Dim objZipEntry As ZipEntry = New ZipEntry(ZipFileName)


			' Specify the Password (optional) only if you
			' wish to use encryption.
			If Conv(iPassword, VariantType.String, "") <> "" Then objZipEntry.IsCrypted = True


			objZipEntry.DateTime = DateTime.Now
			objZipEntry.Size = strmFile.Length
			Dim fi As New FileInfo(strFile)
			If fi.Attributes > 0 Then objZipEntry.ExternalFileAttributes = fi.Attributes
			strmFile.Close()
			crc.Reset()
			crc.Update(abyBuffer)
			objZipEntry.Crc = crc.Value
			strmZipOutputStream.PutNextEntry(objZipEntry)

			strmZipOutputStream.Write(abyBuffer, 0, abyBuffer.Length)

		Next

		'Comprime ricorsivamente le directory presente in quella da zippare
		Try
			For Each strDirectory As String In astrDirs

				strmZipOutputStream = ZipDirectory_Recursive(strmZipOutputStream, strDirectory, strDiskPartenza)

			Next
		Catch ex As Exception
			strmZipOutputStream.Close()
			File.Delete(FileName)
			Return ErrInt.ZipFile_NotCreate
		End Try

		strmZipOutputStream.Finish()
		strmZipOutputStream.Close()

	End Function

	''' <summary>
	''' Comprime ricorsivamente i programmi presenti in una cartella
	''' </summary>
	''' <remarks>Aggiunge le entry zip allo strmZipOutputStream passatogli</remarks>
	Private Function ZipDirectory_Recursive(ByVal strmZipOutputStream As ZipOutputStream, ByVal Path As String, ByVal PathPartenza As String) As ZipOutputStream

		Try
			Dim crc As New ICSharpCode.SharpZipLib.Checksum.Crc32

			Dim astrDirs() As String = Directory.GetDirectories(Path)
			Dim astrFiles() As String = Directory.GetFiles(Path)

			'Comprimo i file della directory
			Dim strFile As String
			For Each strFile In astrFiles

				Dim strmFile As FileStream = File.OpenRead(strFile)
				Dim abyBuffer(strmFile.Length - 1) As Byte
				Dim ZipFileName As String = strFile
				If PathPartenza <> "" Then ZipFileName = ZipFileName.Replace(PathPartenza, "")
				strmFile.Read(abyBuffer, 0, abyBuffer.Length)

				Dim objZipEntry As ZipEntry = New ZipEntry(ZipFileName)

				objZipEntry.DateTime = DateTime.Now
				objZipEntry.Size = strmFile.Length
				Dim fi As New FileInfo(strFile)
				If fi.Attributes > 0 Then objZipEntry.ExternalFileAttributes = fi.Attributes
				strmFile.Close()
				crc.Reset()
				crc.Update(abyBuffer)
				objZipEntry.Crc = crc.Value
				strmZipOutputStream.PutNextEntry(objZipEntry)

				strmZipOutputStream.Write(abyBuffer, 0, abyBuffer.Length)

			Next

			'Comprime ricorsivamente le directory presente in quella da zippare
			For Each strDirectory As String In astrDirs

				strmZipOutputStream = ZipDirectory_Recursive(strmZipOutputStream, strDirectory, PathPartenza)

			Next

			Try

				If UBound(astrFiles) = -1 And UBound(astrDirs) = -1 Then
					Dim ZipFileName As String = Path
					ZipFileName = ZipFileName.Replace(PathPartenza, "")
					ZipFileName = ZipFileName & "/"
					Dim objZipEntry As ZipEntry = New ZipEntry(ZipFileName)
					strmZipOutputStream.PutNextEntry(objZipEntry)
				End If

			Catch ex As Exception
				Dim aaa As String = ""
			End Try


		Catch ex As Exception

			Throw

		End Try


		Return strmZipOutputStream

	End Function

#End Region

#Region "File"

	''' <summary>
	''' Zippa un file qualsiasi
	''' </summary>
	''' <param name="FileName">È il file zip che viene creato</param>
	''' <param name="strFileToZip">Il file da zippare</param>
	Public Function ZipFile(ByVal FileName As String, ByVal strFileToZip As String, Optional ByVal nCompressionLevel As Integer = 6, Optional ByVal nBlockSize As Integer = 0, Optional ByVal iPassword As String = "") As Integer

		If VerificaPresenzaSharpZipLib() = False Then Return 932
		If File.Exists(FileName) Then	'Se il file di destinazione già esiste...
			Return ErrInt.ZipFile_AlreadyExist
		End If
		If Not File.Exists(strFileToZip) Then	'Se il file da zippare non esiste...
			Return 902
		End If

		Dim fsInFile As New FileStream(strFileToZip, FileMode.Open, FileAccess.Read)

		If nBlockSize = 0 Then nBlockSize = fsInFile.Length - 1

		Dim fsOutFile As FileStream = File.Create(FileName)
		Dim strmZipOutputStream As New ZipOutputStream(fsOutFile)
		Dim sNomeFile As String = IOFileProperty_Name(strFileToZip)

		Dim objZipEntry As New ZipEntry(sNomeFile)

		strmZipOutputStream.SetLevel(nCompressionLevel)

		' Specify the Password (optional) only if you
		' wish to use encryption.
		If Conv(iPassword, VariantType.String, "") <> "" Then
			objZipEntry.IsCrypted = True
			strmZipOutputStream.Password = Conv(iPassword, VariantType.String, "")
		End If

		strmZipOutputStream.PutNextEntry(objZipEntry)

		Dim abyBuffer(nBlockSize) As Byte
		Dim nSize As Integer = fsInFile.Read(abyBuffer, 0, abyBuffer.Length)
		strmZipOutputStream.Write(abyBuffer, 0, nSize)
		Try
			While nSize < fsInFile.Length
				Dim nReadSize As Integer = fsInFile.Read(abyBuffer, 0, abyBuffer.Length)
				strmZipOutputStream.Write(abyBuffer, 0, nReadSize)
				nSize += nReadSize
			End While
		Catch ex As Exception
			Throw ex
		End Try
		strmZipOutputStream.Finish()
		strmZipOutputStream.Close()
		fsInFile.Close()

	End Function

#End Region

#Region "UnZip"

	''' <summary>
	''' Estrae una directory da un file ZIP
	''' </summary>
	''' <remarks>Estrae un file ZIP in una directory</remarks>
	Public Function Unzip(ByVal FileName As String, Optional ByVal PathDest As String = "", Optional ByVal iPassword As String = "") As Integer

		If VerificaPresenzaSharpZipLib() = False Then Return 932
		If File.Exists(FileName) = False Then Return ErrInt.ZipFile_NotFound

		If PathDest = "" Then
			PathDest = Path.GetDirectoryName(FileName)
		End If
		Directory.CreateDirectory(PathDest)
		Try
			Dim objZipInputStream As ZipInputStream = New ZipInputStream(File.OpenRead(FileName))

			' Specify the Password (optional) only if you
			' wish to use encryption.
			If Conv(iPassword, VariantType.String, "") <> "" Then objZipInputStream.Password = Conv(iPassword, VariantType.String, "")

			Dim objZipEntry As ZipEntry
			Dim strDirectoryPrecedente As String = ""

			objZipEntry = objZipInputStream.GetNextEntry

			While Not IsNothing(objZipEntry)

				Dim strDirectory As String = Path.GetDirectoryName(objZipEntry.Name)
				Dim strFileName As String = Path.GetFileName(objZipEntry.Name)
				Dim blnDentroDestinazione As Boolean = True

				If strDirectory = "" Then
					strDirectory = PathDest
				Else
					If Mid(strDirectory, 2, 1) = ":" Then
						'Vuol dire che all'interno del file zip è riportato un percorso con disco
						blnDentroDestinazione = PercorsoInterno(PathDest, strDirectory)
					Else
						strDirectory = PathDest & "\" & strDirectory
						blnDentroDestinazione = PercorsoInterno(PathDest, strDirectory)
					End If
				End If

				' Create directory
				If blnDentroDestinazione Then Directory.CreateDirectory(strDirectory)
				If blnDentroDestinazione AndAlso strFileName <> "" Then


					Dim objFileStream As FileStream = File.Create(strDirectory & "\" & strFileName)
					Dim intSize As Integer = 2048
					Dim abyBuffer(intSize) As Byte

					Try
						While (True)
							intSize = objZipInputStream.Read(abyBuffer, 0, abyBuffer.Length)
							If intSize > 0 Then
								objFileStream.Write(abyBuffer, 0, intSize)
							Else
								Exit While
							End If
						End While
					Catch ex As Exception
						objFileStream.Close()
						File.Delete(strDirectory & "\" & strFileName)
						Return 1
					End Try

					objFileStream.Close()

				End If


				objZipEntry = objZipInputStream.GetNextEntry
			End While
			objZipInputStream.Close()


		Catch ex As Exception
			Return 1
		End Try

	End Function

	Private Function PercorsoInterno(ByVal Base As String, ByVal Percorso As String) As Boolean
		Dim strBase As String = Path.GetFullPath(Base).TrimEnd("\"c, "/"c) & Path.DirectorySeparatorChar
		Dim strPercorso As String = Path.GetFullPath(Percorso).TrimEnd("\"c, "/"c) & Path.DirectorySeparatorChar
		Return strPercorso.StartsWith(strBase, StringComparison.OrdinalIgnoreCase)
	End Function

#End Region

#Region "Visualizzazione zip"

	Public Function ZipView(ByVal FileName As String) As String

		If VerificaPresenzaSharpZipLib() = False Then Return 932
		If File.Exists(FileName) = False Then Return ""

		Dim objZipInputStream As ZipInputStream = New ZipInputStream(File.OpenRead(FileName))
		Dim objZipEntry As ZipEntry
		Dim strInfo As String = ""
		objZipEntry = objZipInputStream.GetNextEntry

		While Not IsNothing(objZipEntry)

			strInfo = strInfo & "Name: " & objZipEntry.Name.ToString & vbCrLf
			strInfo = strInfo & "Date: " & objZipEntry.DateTime.ToString & vbCrLf
			strInfo = strInfo & "Size: (-1, if the size information is in the footer)" & vbCrLf
			strInfo = strInfo & vbTab & "Uncompressed: " & objZipEntry.Size.ToString & vbCrLf
			strInfo = strInfo & vbTab & "Compressed: " & objZipEntry.CompressedSize.ToString & vbCrLf

			Dim intSize As Integer = 2048
			Dim abyBuffer(intSize) As Byte
			Dim boolVisualizzaContenuto As Boolean = False

			If boolVisualizzaContenuto Then
				While (True)
					intSize = objZipInputStream.Read(abyBuffer, 0, abyBuffer.Length)
					If intSize > 0 Then
						strInfo = strInfo & New System.Text.ASCIIEncoding().GetString(abyBuffer, 0, intSize) & vbCrLf
					Else
						Exit While
					End If
				End While
			End If

			objZipEntry = objZipInputStream.GetNextEntry
		End While

		objZipInputStream.Close()

		Return strInfo

	End Function


#End Region

#Region "Funzioni comuni"

	Public Function VerificaPresenzaSharpZipLib() As Boolean

		If IOExist(APPLICATION_PATH & "\ICSharpCode.SharpZipLib.dll") = False Then
			Messaggio("ICSharpCode.SharpZipLib.dll mancante o non compatibile" & vbCrLf & "Questa libreria può essere liberamente scaricata da Internet e copiata nella cartella dell'applicazione", "", True, False, False)
			ExecuteWinCmd("http://www.icsharpcode.net/OpenSource/SharpZipLib/Download.aspx", "", False, True)
			Return False
		End If

		Return True

	End Function

#End Region

#End Region

#Region "ZIP 7zip"

	''' <summary>
	''' Creazione di un file zip PWD mediante 7zip
	''' </summary>
	''' <param name="NomeFileFPZ">nome completo del file zip da generare</param>
	''' <param name="NomeCartella">cartella dei file da zippare</param>
	''' <param name="InteraAlberatura">se true zippa tutta la cartella con tutte le sottocartelle, se false solo i file della cartella <paramref name="NomeCartella"/></param>
	''' <param name="iPWDZIP">se non vuoto viene applicata la password al file zip</param>
	''' <param name="iZIPEXE">Percorso di 7zip incluso il file 7z.exe, ad esempio "C:\Program Files\7-Zip\7z.exe", se omesso cerca in "C:\Program Files (x86)\7-Zip\7z.exe"</param>
	Public Sub ZipDirectory_7z(ByVal NomeFileFPZ As String, ByVal NomeCartella As String, Optional ByVal InteraAlberatura As Boolean = False, Optional ByVal iPWDZIP As String = "", Optional ByVal iZIPEXE As String = "")

		IOKill(NomeFileFPZ, True, False)
		If iZIPEXE = "" Then iZIPEXE = "C:\Program Files (x86)\7-Zip\7z.exe"
		Dim EXE As String = iZIPEXE
		Dim CMD_R As String = "a """ & NomeFileFPZ & """ """ & NomeCartella & """ -tzip"
		If InteraAlberatura = False Then CMD_R = "a """ & NomeFileFPZ & """ """ & NomeCartella & """\* -tzip"
		If iPWDZIP <> "" Then
			Dim pwdArg As String = Global.System.Text.RegularExpressions.Regex.Replace(iPWDZIP, "(\\*)""", "$1$1\""")
			pwdArg = Global.System.Text.RegularExpressions.Regex.Replace(pwdArg, "(\\+)$", "$1$1")
			CMD_R &= " -p""" & pwdArg & """"
		End If
		ExecuteWinCmd(EXE, CMD_R, True, True)

		ZipDirectory_ARGS = CMD_R

	End Sub

#End Region

#Region "ZIP TAR"

	''' <summary>
	''' Creazione di un file zip mediante TAR
	''' </summary>
	''' <param name="NomeFileFPZ">nome completo del file zip da generare</param>
	''' <param name="NomeCartella">cartella dei file da zippare</param>
	''' <param name="InteraAlberatura">se true zippa tutta la cartella con tutte le sottocartelle, se false solo i file della cartella <paramref name="NomeCartella"/></param>
	Public Sub ZipDirectory_TAR(ByVal NomeFileFPZ As String, ByVal NomeCartella As String, Optional ByVal InteraAlberatura As Boolean = False)

		Dim zipDir As Boolean

		Dim EXE As String = "tar"
		Dim CMD_R As String = "-a -c -f  """ & NomeFileFPZ & """"
		If InteraAlberatura Then
			CMD_R &= " """ & NomeCartella & """"
		Else
			zipDir = True
			CMD_R &= " -C """ & NomeCartella & """ *"
		End If

		ExecuteWinCmd(EXE, CMD_R, True, True)

		ZipDirectory_ARGS = CMD_R

	End Sub

#End Region

#Region "ZIP Powershell"

	''' <summary>
	''' Creazione di un file zip mediante Powershell (cmdlet Compress-Archive) 
	''' </summary>
	''' <param name="NomeFileFPZ">nome completo del file zip da generare</param>
	''' <param name="NomeCartella">cartella dei file da zippare</param>
	''' <param name="InteraAlberatura">se true zippa tutta la cartella con tutte le sottocartelle, se false solo i file della cartella <paramref name="NomeCartella"/></param>
	Public Sub ZipDirectory_CompressArchive(ByVal NomeFileFPZ As String, ByVal NomeCartella As String, Optional ByVal InteraAlberatura As Boolean = False)

		Dim sourceDir As String = NomeCartella
		Dim targetFile As String = NomeFileFPZ
		Dim psCommand As String

		' Comando PowerShell per comprimere tutta l'alberatura
		If InteraAlberatura Then
			psCommand = String.Format("Compress-Archive -LiteralPath '{0}' -DestinationPath '{1}' -Force", sourceDir.Replace("'", "''"), targetFile.Replace("'", "''"))
		Else
			sourceDir += "/*"
			psCommand = String.Format("Compress-Archive -Path '{0}' -DestinationPath '{1}' -Force", sourceDir.Replace("'", "''"), targetFile.Replace("'", "''"))
		End If

		ZipDirectory_ARGS = psCommand

		Dim startInfo As New ProcessStartInfo()
		startInfo.FileName = "powershell.exe"
		startInfo.Arguments = String.Format("-NoProfile -ExecutionPolicy Bypass -Command ""& {{ {0} }}""", psCommand)
		startInfo.UseShellExecute = False
		startInfo.CreateNoWindow = True
		startInfo.RedirectStandardError = True

		Try
			Console.WriteLine("Esecuzione in corso...")
			Using proc As Process = Process.Start(startInfo)
				Dim ec As String = proc.StandardError.ReadToEnd()
				proc.WaitForExit()

				If proc.ExitCode = 0 Then
					Console.WriteLine("Operazione completata!")
				Else
					Console.WriteLine("Dettaglio Errore PowerShell:")
					Console.WriteLine(ec)
				End If
			End Using
		Catch ex As Exception
			Console.WriteLine("Errore avvio processo: " & ex.Message)
		End Try

		Console.WriteLine("Premi un tasto per uscire...")

	End Sub

#End Region

End Module

	Public Enum LogGroup As Integer
		Application = 1                           'apps written by your company.
		System = 2                                'Windows events
		Security = 3                              'empty now, gains events only when machine is part of a domain
		UserDefined = 4                           'all other apps and utilities go here.
	End Enum
