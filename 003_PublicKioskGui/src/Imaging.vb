' Captures WPF elements as PNG screenshots and rebuilds bitmaps at 96 dpi. SaveScreenShot relies
' on CreateBitmapFromVisual to render the element. FixBitMap passes its result to
' BitmapSourceToBitmapImage, which re-encodes it as a PNG-backed BitmapImage.
' BitMapSourceToByteArray copies raw pixels out for callers that need bytes, and it swallows
' exceptions, as CreateBitmapFromVisual does.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.IO

Public Class Imaging
    ''' <summary>
    ''' Writes a PNG of the element into a fixed folder, which is created when missing. The file
    ''' name is the element's Name plus "_" when a Name is set, followed by the current time.
    ''' </summary>
    Public Shared Sub SaveScreenShot(RenderSource As FrameworkElement, dpiX As Double, dpiY As Double)
        Dim folder As String = "C:\Users\KioskUser\Pictures\Development\ClientSite\Screen Shots\Via_F8\"
        Dim FileName As String
        Dim fs As FileStream
        If Not Directory.Exists(folder) Then
            Directory.CreateDirectory(folder)
        End If
        FileName = RenderSource.Name
        If Not String.IsNullOrEmpty(FileName) Then
            FileName &= "_"
        End If
        ' Now.ToString follows the current culture, so "/" and ":" are replaced because Windows
        ' file names cannot hold them. FileMode.Create overwrites a shot taken in the same second.
        ' An element with no size yet gives no bitmap, and then no file is written.
        Dim bmp As BitmapSource = CreateBitmapFromVisual(RenderSource, dpiX, dpiY)
        If IsNothing(bmp) Then Exit Sub
        fs = File.Open(folder & FileName & Now.ToString.Replace("/", "-").Replace(":", ".") & ".png", FileMode.Create)
        ' Dispose in Finally releases the file even when encoding throws.
        Try
            Dim encoder As New PngBitmapEncoder
            encoder.Frames.Add(BitmapFrame.Create(bmp))
            encoder.Save(fs)
            fs.Close()
        Finally
            fs.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Renders the element at the requested dpi, where pixel size is size in units times dpi / 96.
    ''' For example, 200 by 100 units at 144 dpi gives a 300 by 150 bitmap. Any exception returns
    ''' Nothing.
    ''' </summary>
    Public Shared Function CreateBitmapFromVisual(target As FrameworkElement, dpiX As Double, dpiY As Double) As BitmapSource
        Try
            If target Is Nothing Then
                Return Nothing
            End If

            Dim bounds As Rect = New Rect(0, 0, target.ActualWidth, target.ActualHeight)

            ' A width or height under 1 unit could round to a zero-pixel bitmap, so Nothing is
            ' returned instead.
            If bounds.Width < 1 OrElse bounds.Height < 1 Then
                Return Nothing
            End If

            Dim rtb As RenderTargetBitmap = New RenderTargetBitmap(CInt((bounds.Width * dpiX / 96.0)), CInt((bounds.Height * dpiY / 96.0)), dpiX, dpiY, PixelFormats.Default)

            Dim dv As DrawingVisual = New DrawingVisual

            ' The brush paints the element's rendered content into a rectangle the size of its
            ' descendant bounds, placed at the origin. Stretch.None keeps the content at its own
            ' scale rather than fitting it to the rectangle.
            Using ctx As DrawingContext = dv.RenderOpen()
                Dim vb As VisualBrush = New VisualBrush(target)
                vb.Stretch = Stretch.None
                bounds = VisualTreeHelper.GetDescendantBounds(target)
                bounds = New Rect(0, 0, bounds.Width, bounds.Height)
                ctx.DrawRectangle(vb, Nothing, bounds)
            End Using

            rtb.Render(dv)

            ' Clearing and dropping the DrawingVisual after Render leaves only the bitmap
            ' referenced.
            dv.Children.Clear()
            dv = Nothing

            Return rtb
        Catch ex As Exception
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Rebuilds the image at 96 dpi when its size in units falls below its pixel size or exceeds it
    ''' by more than 2. For example, 100 pixels at 72 dpi is 133.3 units. A given image is always
    ''' re-encoded as a new PNG BitmapImage; Nothing gives Nothing.
    ''' </summary>
    Public Shared Function FixBitMap(img As BitmapImage) As BitmapImage
        Dim rv As BitmapSource = Nothing
        If Not IsNothing(img) AndAlso (img.Height < img.PixelHeight OrElse img.Height - img.PixelHeight > 2 OrElse
             img.Width < img.PixelWidth OrElse img.Width - img.PixelWidth > 2) Then

            Try
                If Not IsNothing(img) Then
                    Dim dpi As Double = 96
                    Dim imageWidth As Integer = img.PixelWidth
                    Dim imageHeight As Integer = img.PixelHeight
                    ' The stride assumes four bytes per pixel, e.g. 100 pixels wide gives 400
                    ' bytes per row, and a 100 by 50 image needs a 20,000-byte buffer.
                    Dim stride As Integer = imageWidth * 4
                    Dim bitmapData(stride * imageHeight - 1) As Byte
                    img.CopyPixels(bitmapData, stride, 0)

                    ' Only the dpi changes; format, palette and pixels are copied as they are, so
                    ' the size in units now equals the pixel size.
                    rv = BitmapSource.Create(imageWidth, imageHeight, dpi, dpi, img.Format, img.Palette, bitmapData, stride)
                End If
            Catch ex As Exception
                ' If copying fails, the original image is re-encoded instead.
                rv = img
            End Try
        Else
            If Not IsNothing(img) Then
                rv = img
            End If
        End If
        Return If(IsNothing(rv), Nothing, BitmapSourceToBitmapImage(rv))
    End Function
    ''' <summary>
    ''' Encodes the source as PNG and loads the bytes into a new BitmapImage. The bytes are copied
    ''' into a separate MemoryStream, so closing outStream does not affect the image.
    ''' </summary>
    Private Shared Function BitmapSourceToBitmapImage(bs As BitmapSource) As BitmapImage
        Dim bitmapEncoder As PngBitmapEncoder = New PngBitmapEncoder()
        Dim outStream As MemoryStream = New MemoryStream()
        Dim bitmapImage As BitmapImage = New BitmapImage()

        bitmapEncoder.Frames.Add(BitmapFrame.Create(bs))
        bitmapEncoder.Save(outStream)
        bitmapImage.BeginInit()
        bitmapImage.StreamSource = New MemoryStream(outStream.ToArray())
        bitmapImage.EndInit()

        outStream.Close()
        Return bitmapImage
    End Function

    ''' <summary>
    ''' Copies raw pixel rows with no header or size information, using the same
    ''' four-bytes-per-pixel stride as FixBitMap. A Nothing image gives Nothing.
    ''' </summary>
    Public Shared Function BitMapSourceToByteArray(img As BitmapSource) As Byte()
        Dim rv As Byte() = Nothing
        Try
            If Not IsNothing(img) Then
                Dim dpi As Double = 96
                Dim imageWidth As Integer = img.PixelWidth
                Dim imageHeight As Integer = img.PixelHeight
                Dim stride As Integer = imageWidth * 4
                ReDim rv(stride * imageHeight - 1)
                img.CopyPixels(rv, stride, 0)
            End If
        Catch ex As Exception
        End Try
        Return rv
    End Function
End Class
