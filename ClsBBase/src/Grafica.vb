Imports System.Drawing
Imports System.Drawing.Imaging

Public Module Grafica
    Private Declare Function DestroyIcon Lib "user32.dll" (ByVal hIcon As System.IntPtr) As Boolean
    ' ==================================================================================================================
    '   NOME:           Image_Compression
    '   DESCRIZIONE:    Comprime, ridimensiona (e converte se fornito nome di output) un'immagine
    '   PARAMETRI:
    '       > in/out    FileInput       : File sorgente immagine
    '       > in/out    StreamInput     : Stream sorgente immagine
    '       >in/out     FileOutput      : nome del file di output
    '       >   out     StreamOutput    : Oggetto Stream di output
    '       > in        Page            : se forntio fa lo stream su pagina
    '       > in        Compressione    : qualita' dell'immagine (0=compressione massima, 100=compressione minima)
    '       > in        MimeTypeOutput  : oggetto codificatore (codifica immagine)
    '       > in        Width           : Larghezza massima dell'immagine
    '       > in        Heigth          : Altezza massima dell'immagine
    '   RETURN:
    '       0   : OK, default
    '       101 : Impossibile aprire file o stream sorgente
    '       102 : Errore di compressione dell'immagine (paramtetrizzazione compressione)
    '   ANNOTAZIONI:
    '       Esempio:
    '           Dim myS As IO.FileStream = Nothing
    '           Image_Compression("c:\temp\A1.jpg", , "", myS, Page)
    ' ==================================================================================================================
    Public Function Image_Compression(Optional ByVal FileInput As String = "", _
                                      Optional ByVal StreamInput As System.IO.FileStream = Nothing, _
                                      Optional ByVal FileOutput As String = "", _
                                      Optional ByRef StreamOutput As System.IO.FileStream = Nothing, _
                                      Optional ByVal Page As Object = Nothing, _
                                      Optional ByVal Compressione As Integer = 100, _
                                      Optional ByVal MimeTypeOutput As String = "image/jpeg", _
                                      Optional ByVal Width As Integer = 0, _
                                      Optional ByVal Heigth As Integer = 0) As Long
        ' valori plausibili
        If Compressione < 0 Then Compressione = 0
        ' Quality is clamped to 0..100: 0 gives the smallest file, 100 the best quality.
        If Compressione > 100 Then Compressione = 100

        ' apre immagine
        Dim mySourceBm As System.Drawing.Bitmap = Nothing
        Dim mySourceImage As System.Drawing.Image = Nothing
        Dim myInputStream As System.IO.FileStream = Nothing
        Try
            ' Without a resize, the Bitmap is built straight from the file path, and GDI+ keeps
            ' the file open until the bitmap is disposed.
            If Heigth = 0 And Width = 0 And IO.IOExist(FileInput) Then
                mySourceBm = New Bitmap(FileInput)
            Else
                If IO.IOExist(FileInput) Then
                    StreamInput = IO.IOGetStream(FileInput, IOMode.Input, False)
                    myInputStream = StreamInput

                    mySourceImage = System.Drawing.Image.FromStream(StreamInput)
                Else
                    ' When FileInput does not exist, StreamInput must be an open image stream. If
                    ' it is Nothing, FromStream throws and 101 is returned.
                    mySourceImage = System.Drawing.Image.FromStream(StreamInput)
                End If

                If Heigth = 0 And Width = 0 Then
                    mySourceBm = New System.Drawing.Bitmap(mySourceImage)
                Else
                    ' The image is stretched to exactly Width x Heigth, so the aspect ratio is not
                    ' kept. If only one of the two is 0, the Bitmap constructor throws and 101 is
                    ' returned.
                    mySourceBm = New System.Drawing.Bitmap(mySourceImage, New System.Drawing.Size(Width, Heigth))
                End If
            End If
        Catch
            If Not myInputStream Is Nothing Then myInputStream.Close()
            Return 101
        End Try

        Try
            ' prepara compressione
            Dim cmpParam As New EncoderParameters()
            Dim cmpparm As New EncoderParameter(Encoder.Quality, Compressione)
            cmpParam.Param(0) = cmpparm
            'imposta il formato come  definito in mimetypeoutput
            Dim myEncoders() As ImageCodecInfo = ImageCodecInfo.GetImageEncoders
            Dim cmpEncoders As ImageCodecInfo = Nothing
            Dim j As Integer
            ' The first encoder whose MIME type matches is used. If none matches, cmpEncoders
            ' stays Nothing, Save throws and 102 is returned.
            For j = 0 To myEncoders.Length - 1
                If myEncoders(j).MimeType = MimeTypeOutput Then
                    cmpEncoders = myEncoders(j)
                    Exit For
                End If
            Next
            ' Scrive su file
            If FileOutput <> "" Then
                IO.IOKill(FileOutput, True, False)
                mySourceBm.Save(FileOutput, cmpEncoders, cmpParam)
            End If
            ' Scrive su response
            If Not IsNothing(Page) Then
                ' Page is late bound, so any object exposing Response works. The response is
                ' cleared first so that only the image bytes are sent.
                Page.Response.Clear()
                Page.Response.ContentType = MimeTypeOutput
                mySourceBm.Save(Page.Response.OutputStream, cmpEncoders, cmpParam)
            End If
            ' output su stream se richiesto
            If Not IsNothing(StreamOutput) Then
                ' The stream is written only when the caller passes a non-Nothing StreamOutput.
                ' That object is replaced by a new stream opened on a temporary file under
                ' APPLICATION_PATH, unique to this call and deleted when the stream is closed.
                Dim StreamFile As String = APPLICATION_PATH & "\TEMP" & System.Guid.NewGuid().ToString("N")
                IO.IOKill(StreamFile, True, False)
                mySourceBm.Save(StreamFile, cmpEncoders, cmpParam)
                StreamOutput = New System.IO.FileStream(StreamFile, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read, 4096, System.IO.FileOptions.DeleteOnClose)
            End If

            Image_Compression = 0
        Catch
            Return ErrInt.IO_OutputNotWrite
        Finally
            If Not mySourceBm Is Nothing Then mySourceBm.Dispose()
            If Not mySourceImage Is Nothing Then mySourceImage.Dispose()
            If Not myInputStream Is Nothing Then myInputStream.Close()
        End Try
    End Function
    ' ==================================================================================================================
    '   NOME:           Image_CreaIcona
    '   DESCRIZIONE:    Crea un'icona da immagine
    '   PARAMETRI:
    '       > in        FileImageInput  : File sorgente immagine
    '       > in        FileIconOutput  : nome del file icona di output
    '   RETURN:
    '       0   : OK, default
    ' ==================================================================================================================
    Public Function Image_CreaIcona(ByVal FileImageInput As String, _
                                    ByVal FileIconOutput As String) As Long
        Dim myImage As Bitmap
        ' There is no Try here, so errors reach the caller. The return value is never assigned, so
        ' a normal return is always 0.
        myImage = New Bitmap(FileImageInput)
        Dim myIcon As New System.IntPtr
        myIcon = myImage.GetHicon
        myImage.Dispose()
        Dim newIcon As System.Drawing.Icon = System.Drawing.Icon.FromHandle(myIcon)
        Dim fs As New System.IO.FileStream(FileIconOutput, System.IO.FileMode.Create)
        newIcon.Save(fs)
        fs.Flush()
        fs.Close()
        newIcon.Dispose()
        DestroyIcon(myIcon)
    End Function


End Module
