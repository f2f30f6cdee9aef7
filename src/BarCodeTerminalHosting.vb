' Converts images to and from byte arrays, scales them with high-quality drawing settings, and
' GZip-compresses or decompresses byte arrays. The byte-array resize methods decode the bytes with
' ConvertFromStorageType and pick a target size from the source and target aspect ratios. They
' then call the Image overload of ResizeImage to draw the image and re-encode it as JPEG, and turn
' the result back into bytes with ConvertToStorageType. The crop variant scales to the requested
' height and then keeps a centred window of the requested width. The GZip class holds no state and
' has only shared methods.
Imports System.Drawing.Imaging

Public Class ImageValueConverter
    ''' <summary>
    ''' Both conversions use a byte array as the storage form, and ConvertToStorageType passes this
    ''' type to ImageConverter.ConvertTo.
    ''' </summary>
    Public Shared ReadOnly Property StorageType() As System.Type
        Get
            Return GetType(Byte())
        End Get
    End Property

    ''' <summary>
    ''' Nothing passes through unchanged; any other value is encoded into a byte array by
    ''' ImageConverter.
    ''' </summary>
    Public Shared Function ConvertToStorageType(ByVal value As Object) As Object
        If value Is Nothing Then
            Return Nothing
        Else
            Dim converter As New System.Drawing.ImageConverter
            Return converter.ConvertTo(value, StorageType)
        End If
    End Function

    ''' <summary>
    ''' Nothing passes through unchanged; any other value is decoded into an Image by
    ''' ImageConverter.
    ''' </summary>
    Public Shared Function ConvertFromStorageType(ByVal value As Object) As Object
        If value Is Nothing Then
            Return Nothing
        Else
            Dim converter As New System.Drawing.ImageConverter
            Return converter.ConvertFrom(value)
        End If
    End Function


    ''' <summary>
    ''' Draws the image stretched onto a new bitmap of exactly Width by Height without keeping the
    ''' aspect ratio, so callers that want the ratio kept compute the size first.
    ''' </summary>
    Public Shared Function ResizeImage(InputImage As System.Drawing.Image, Width As Integer, Height As Integer) As System.Drawing.Image
        'converted from an answer on StackOverflow
        Dim outputImage As Image
        Dim canvas As Graphics
        ' Creating the bitmap or its Graphics can throw for some source pixel formats, such as
        ' indexed ones that Graphics.FromImage refuses, so the fallback draws onto 32bpp RGB
        ' instead.
        Try
            outputImage = New Bitmap(Width, Height, InputImage.PixelFormat)
            canvas = Graphics.FromImage(outputImage)
        Catch Ex As Exception
            outputImage = New Bitmap(Width, Height, PixelFormat.Format32bppRgb)
            canvas = Graphics.FromImage(outputImage)
        End Try

        canvas.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
        canvas.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        canvas.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic

        Dim targetRectangle As New Rectangle(0, 0, Width, Height)
        canvas.DrawImage(InputImage, targetRectangle)

        ' Saving to a JPEG stream and reloading it makes the returned image a decoded lossy JPEG,
        ' not the bitmap that was drawn.
        Dim outputMS As New System.IO.MemoryStream
        outputImage.Save(outputMS, ImageFormat.Jpeg)
        outputImage = Image.FromStream(outputMS)
        Return outputImage.Clone
    End Function

    ''' <summary>
    ''' Fits the image inside Width by Height while keeping its aspect ratio. For example, an
    ''' 800x400 source (ratio 2.0) fitted into 300x300 (ratio 1.0) takes the first branch and gives
    ''' 300 by CInt(300 / 2.0) = 150.
    ''' </summary>
    Public Shared Function ResizeImage(ByVal InputImage() As Byte, ByVal Width As Integer, ByVal Height As Integer) As Byte()
        If InputImage Is Nothing Then
            Return Nothing
        Else
            Dim source As Image = ConvertFromStorageType(InputImage)

            Dim destWidth As Integer
            Dim destHeight As Integer

            Dim original As Double = source.Width / source.Height
            Dim destination As Double = Width / Height

            ' If original is greater than destination, then use original width as max
            If (original > destination) Then
                destWidth = Width
                destHeight = CInt(Width / original)
                ' Else original is smaller than destination, so use original height as max
            Else
                destHeight = Height
                destWidth = CInt(Height * original)
            End If

            Return ConvertToStorageType(ResizeImage(source, destWidth, destHeight))
        End If
    End Function

    ''' <summary>
    ''' Scales to exactly the requested height, keeping the aspect ratio, and crops equally from the
    ''' left and right if the result is too wide. For example, 800x400 into 300x300 gives destWidth
    ''' CInt(300 * 2.0) = 600, and since 600 &gt; 300 the kept columns start at (600 - 300) / 2 =
    ''' 150.
    ''' </summary>
    Public Shared Function ResizeImageAndHorizontalCrop(ByVal InputImage() As Byte, ByVal Width As Integer, ByVal Height As Integer) As Byte()
        If InputImage Is Nothing Then
            Return Nothing
        Else
            Dim source As Image = ConvertFromStorageType(InputImage)

            Dim destWidth As Integer
            Dim destHeight As Integer

            Dim original As Double = source.Width / source.Height
            Dim destination As Double = Width / Height

            ' If original is wider than destination, then we're going to need to crop it, in which case it all depends on the height
            If (original > destination) Then
                destHeight = Height
                destWidth = CInt(Height * original)
                ' Else original is squarer than destination, so use original height as max
            Else
                destHeight = Height
                destWidth = CInt(Height * original)
            End If

            Dim tempImage As Image

            ' The resize is skipped only when the computed width and the requested height already
            ' match the source, so the source image is reused with its own pixel format.
            If destWidth = source.Width AndAlso Height = source.Height Then
                tempImage = source
            Else
                tempImage = ResizeImage(source, destWidth, destHeight)
            End If

            Dim finalImage As Image

            'crop it horizontally if needed
            If destWidth > Width Then
                ' An image reused as it is may have an indexed pixel format, which
                ' Graphics.FromImage refuses, so it is then drawn onto a 32bpp bitmap instead.
                Dim outputImage = New Bitmap(Width, Height, If((tempImage.PixelFormat And PixelFormat.Indexed) = 0, tempImage.PixelFormat, PixelFormat.Format32bppRgb))
                Dim canvas As Graphics = Graphics.FromImage(outputImage)

                canvas.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                canvas.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                canvas.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic


                ' The / operator yields a Double that is rounded when stored as an Integer, so an
                ' odd difference such as 301 / 2 = 150.5 becomes 150.
                Dim horizontalMidpoint As Integer = (destWidth - Width) / 2
                Dim destRectangle As New Rectangle(0, 0, Width, Height)
                Dim sourceRectangle As New Rectangle(horizontalMidpoint, 0, Width, Height)

                canvas.DrawImage(tempImage, destRectangle, sourceRectangle, GraphicsUnit.Pixel)

                Dim outputMS As New System.IO.MemoryStream
                outputImage.Save(outputMS, ImageFormat.Jpeg)
                finalImage = Image.FromStream(outputMS).Clone
            Else
                finalImage = tempImage
            End If

            Return ConvertToStorageType(finalImage)
        End If
    End Function
End Class

''' <summary>
''' The private constructor stops instances from being created, so the class is used only through
''' its shared methods.
''' </summary>
Public NotInheritable Class GZipCompressor

    Private Sub New()
    End Sub

    Public Shared Function Compress(ByVal data As Byte()) As Byte()
        If data Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Dim outputStream As Byte()
        Using ms = New System.IO.MemoryStream()
            ' The GZipStream is closed before ToArray so that it writes its final block and
            ' footer; reading the buffer earlier would return incomplete data. ToArray still works
            ' after the MemoryStream has been closed.
            Dim gzipStream = New System.IO.Compression.GZipStream(ms, System.IO.Compression.CompressionMode.Compress)
            gzipStream.Write(data, 0, data.Length)
            gzipStream.Close()
            outputStream = ms.ToArray()
        End Using

        Return outputStream
    End Function


    ''' <summary>
    ''' A null argument throws ArgumentNullException, and input that is not valid GZip data throws
    ''' when it is read.
    ''' </summary>
    Public Shared Function Decompress(ByVal data As Byte()) As Byte()
        If data Is Nothing Then
            Throw New ArgumentNullException()
        End If

        Dim outputStream As Byte()
        Using ms = New System.IO.MemoryStream()
            Using mm As System.IO.Stream = New System.IO.Compression.GZipStream(New System.IO.MemoryStream(data), System.IO.Compression.CompressionMode.Decompress)
                Const size As Integer = 4096
                Dim buffer = New Byte(size - 1) {}
                ' Reads in 4096-byte chunks until Read returns 0 and appends each chunk to ms, so
                ' the decompressed size does not need to be known in advance.
                Do
                    Dim count As Integer = mm.Read(buffer, 0, buffer.Length)
                    If count <= 0 Then
                        Exit Do
                    End If
                    ms.Write(buffer, 0, count)
                Loop
                mm.Close()
            End Using
            outputStream = ms.ToArray()
        End Using
        Return outputStream
    End Function
End Class
