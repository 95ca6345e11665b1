' Stand-in for Gif.Components.AnimatedGifEncoder (an outside GIF encoder that is not served): only the members the parts call.
' The GIF89a itself (colour quantisation, LZW, colour tables, NETSCAPE2.0 loop block) is written by the served SixLabors.ImageSharp.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports SixLabors.ImageSharp.PixelFormats
Imports SixLabors.ImageSharp.Formats.Gif
Imports Sharp = SixLabors.ImageSharp

Namespace Global.Gif.Components
    Public Class AnimatedGifEncoder
        Private output As FileStream, frames As Sharp.Image(Of Bgra32)
        Private width As Integer, height As Integer
        Private delay As Integer, repeat As Integer = -1
        Private transparent As Color = Color.Empty

        ''' <summary>Creates the GIF file; False when it can't be written.</summary>
        Public Function Start(file As String) As Boolean
            If output IsNot Nothing Then output.Dispose()
            If frames IsNot Nothing Then frames.Dispose()
            output = Nothing : frames = Nothing
            Try
                output = New FileStream(file, FileMode.Create, FileAccess.Write)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>The delay of the frames added from now on, in milliseconds (stored in hundredths).</summary>
        Public Sub SetDelay(ms As Integer)
            delay = CInt(Math.Round(ms / 10.0))
        End Sub

        ''' <summary>-1 plays once (no loop block), 0 loops forever, n loops n times (ImageSharp leaves the block out for 1).</summary>
        Public Sub SetRepeat(iter As Integer)
            repeat = iter
        End Sub

        ''' <summary>The sampling step of the outside encoder's quantiser; here every pixel is read, the best it offers.</summary>
        Public Sub SetQuality(quality As Integer)
        End Sub

        ''' <summary>Pixels of this colour (RGB) become transparent in the frames added from now on.</summary>
        Public Sub SetTransparent(c As Color)
            transparent = c
        End Sub

        ''' <summary>Encodes the frame at once (the caller may dispose it right after); the first frame sets the
        ''' GIF's size, a frame of another size is drawn unscaled at 0,0 on a canvas of that size.</summary>
        Public Function AddFrame(im As Image) As Boolean
            If im Is Nothing OrElse output Is Nothing Then Return False
            If frames Is Nothing Then width = im.Width : height = im.Height
            Dim bytes() As Byte = GetPixels(im)
            Dim frame As Sharp.ImageFrame(Of Bgra32)
            If frames Is Nothing Then
                frames = Sharp.Image.LoadPixelData(Of Bgra32)(bytes, width, height)
                frame = frames.Frames.RootFrame
            Else
                Using one As Sharp.Image(Of Bgra32) = Sharp.Image.LoadPixelData(Of Bgra32)(bytes, width, height)
                    frame = frames.Frames.AddFrame(one.Frames.RootFrame)
                End Using
            End If
            Dim meta As GifFrameMetadata = Sharp.MetadataExtensions.GetGifMetadata(frame.Metadata)
            meta.FrameDelay = delay
            If Not transparent.IsEmpty Then meta.DisposalMethod = GifDisposalMethod.RestoreToBackground
            Return True
        End Function

        ''' <summary>The frame as BGRA bytes at the GIF's size: alpha is dropped, except that the transparent colour
        ''' becomes fully transparent.</summary>
        Private Function GetPixels(im As Image) As Byte()
            Dim bytes(width * height * 4 - 1) As Byte
            Using b As New Bitmap(width, height, PixelFormat.Format32bppArgb)
                Using g As Graphics = Graphics.FromImage(b)
                    g.DrawImage(im, New Rectangle(0, 0, im.Width, im.Height))
                End Using
                Dim data As BitmapData = b.LockBits(New Rectangle(0, 0, width, height), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
                For y As Integer = 0 To height - 1
                    Runtime.InteropServices.Marshal.Copy(data.Scan0 + y * data.Stride, bytes, y * width * 4, width * 4)
                Next
                b.UnlockBits(data)
            End Using
            For i As Integer = 0 To bytes.Length - 1 Step 4
                If Not transparent.IsEmpty AndAlso bytes(i) = transparent.B AndAlso bytes(i + 1) = transparent.G AndAlso bytes(i + 2) = transparent.R Then
                    bytes(i) = 0 : bytes(i + 1) = 0 : bytes(i + 2) = 0 : bytes(i + 3) = 0
                Else
                    bytes(i + 3) = 255
                End If
            Next
            Return bytes
        End Function

        ''' <summary>Writes the GIF with the frames added and closes the file; False when there is no frame.</summary>
        Public Function Finish() As Boolean
            If output Is Nothing Then Return False
            Try
                If frames Is Nothing Then Return False
                ' A repeat count of 1 is how ImageSharp is told to leave the loop block out.
                Sharp.MetadataExtensions.GetGifMetadata(frames.Metadata).RepeatCount = CUShort(If(repeat < 0, 1, Math.Min(repeat, 65535)))
                frames.Save(output, New GifEncoder With {.ColorTableMode = GifColorTableMode.Local})
                Return True
            Finally
                output.Dispose() : output = Nothing
                If frames IsNot Nothing Then frames.Dispose() : frames = Nothing
            End Try
        End Function
    End Class
End Namespace
