' Stand-in for Aspose.PSD: the save options, each writing the composed pixels through System.Drawing at the depth it asks for
' as far as libgdiplus writes it (PNG, JPEG, GIF and TIFF at 8 bits a channel; 1-, 4- and 8-bit indexed PNG and BMP); 16-bit BMP
' is written here by hand, and .psd by PsdFile.vb.
Imports System.Runtime.InteropServices
Imports Gdi = System.Drawing
Imports GdiImaging = System.Drawing.Imaging

Namespace Global.Aspose.PSD.ImageOptions
    ''' <summary>A flat .psd (PsdFile.vb) in RGB or Grayscale, with 8, 16 or 32 bits a channel.</summary>
    Partial Public Class PsdOptions
        Inherits ImageOptionsBase
        Public Property ColorMode As FileFormats.Psd.ColorModes = FileFormats.Psd.ColorModes.Rgb
        Public Property ChannelBitsCount As Short = 8

        Friend Overrides Sub Write(argb As Integer(), width As Integer, height As Integer, filePath As String)
            PsdFile.Write(argb, width, height, filePath, ColorMode, ChannelBitsCount)
        End Sub
    End Class

    ''' <summary>Truecolour with alpha; grey with alpha (grey pixels, alpha kept); grey or indexed at BitDepth 1, 2, 4 or 8 (2 is
    ''' written as 4) through a palette of 2^BitDepth entries. Truecolour is written at 8 bits a channel whatever BitDepth says.</summary>
    Partial Public Class PngOptions
        Inherits ImageOptionsBase
        Public Property ColorType As FileFormats.Png.PngColorType = FileFormats.Png.PngColorType.TruecolorWithAlpha
        Public Property BitDepth As Byte = 8

        Friend Overrides Sub Write(argb As Integer(), width As Integer, height As Integer, filePath As String)
            Dim bits As Integer = Math.Max(1, Math.Min(8, CInt(BitDepth)))
            Select Case ColorType
                Case FileFormats.Png.PngColorType.IndexedColor
                    Encode.SaveIndexed(Pixels.OnWhite(argb), bits, width, height, filePath, GdiImaging.ImageFormat.Png)
                Case FileFormats.Png.PngColorType.Grayscale
                    Encode.SaveGrey(Pixels.OnWhite(argb), bits, width, height, filePath, GdiImaging.ImageFormat.Png)
                Case FileFormats.Png.PngColorType.GrayscaleWithAlpha
                    Encode.SaveArgb(Pixels.Grey(argb), width, height, filePath, GdiImaging.ImageFormat.Png)
                Case FileFormats.Png.PngColorType.Truecolor
                    Encode.SaveArgb(Pixels.OnWhite(argb), width, height, filePath, GdiImaging.ImageFormat.Png)
                Case Else
                    Encode.SaveArgb(argb, width, height, filePath, GdiImaging.ImageFormat.Png)
            End Select
        End Sub
    End Class

    ''' <summary>Baseline JPEG at Quality, laid over white; 8 bits a channel whatever BitsPerChannel says.</summary>
    Partial Public Class JpegOptions
        Inherits ImageOptionsBase
        Public Property Quality As Integer = 75
        Public Property BitsPerChannel As Byte = 8

        Friend Overrides Sub Write(argb As Integer(), width As Integer, height As Integer, filePath As String)
            Using p As New GdiImaging.EncoderParameters(1)
                p.Param(0) = New GdiImaging.EncoderParameter(GdiImaging.Encoder.Quality, CLng(Quality))
                Encode.SaveArgb(Pixels.OnWhite(argb), width, height, filePath, GdiImaging.ImageFormat.Jpeg, p)
            End Using
        End Sub
    End Class

    ''' <summary>A 256-entry median-cut palette, laid over white. BackgroundColorIndex is kept but not written: System.Drawing
    ''' sets the GIF's background index itself.</summary>
    Partial Public Class GifOptions
        Inherits ImageOptionsBase
        Public Property BackgroundColorIndex As Byte

        Friend Overrides Sub Write(argb As Integer(), width As Integer, height As Integer, filePath As String)
            Encode.SaveIndexed(Pixels.OnWhite(argb), 8, width, height, filePath, GdiImaging.ImageFormat.Gif)
        End Sub
    End Class

    ''' <summary>One 32-bit RGBA page.</summary>
    Partial Public Class TiffOptions
        Inherits ImageOptionsBase
        Public Sub New(expectedFormat As FileFormats.Tiff.Enums.TiffExpectedFormat)
        End Sub

        Friend Overrides Sub Write(argb As Integer(), width As Integer, height As Integer, filePath As String)
            Encode.SaveArgb(argb, width, height, filePath, GdiImaging.ImageFormat.Tiff)
        End Sub
    End Class

    ''' <summary>1, 4 or 8 bits a pixel through a median-cut palette; 16 (5 bits a channel), 24 or 32. Below 32 the pixels are laid
    ''' over white. Other depths are refused.</summary>
    Partial Public Class BmpOptions
        Inherits ImageOptionsBase
        Public Property BitsPerPixel As Integer = 24

        Friend Overrides Sub Write(argb As Integer(), width As Integer, height As Integer, filePath As String)
            Select Case BitsPerPixel
                Case 1, 4, 8
                    Encode.SaveIndexed(Pixels.OnWhite(argb), BitsPerPixel, width, height, filePath, GdiImaging.ImageFormat.Bmp)
                Case 16
                    Encode.SaveBmp16(Pixels.OnWhite(argb), width, height, filePath)
                Case 24
                    Encode.SaveRgb24(Pixels.OnWhite(argb), width, height, filePath, GdiImaging.ImageFormat.Bmp)
                Case 32
                    Encode.SaveArgb(argb, width, height, filePath, GdiImaging.ImageFormat.Bmp)
                Case Else
                    Throw New ArgumentException("A BMP holds 1, 4, 8, 16, 24 or 32 bits a pixel, not " & BitsPerPixel & ".")
            End Select
        End Sub
    End Class
End Namespace

Namespace Global.Aspose.PSD
    Friend Module Encode
        Friend Sub SaveArgb(argb As Integer(), width As Integer, height As Integer, filePath As String, format As GdiImaging.ImageFormat,
                            Optional params As GdiImaging.EncoderParameters = Nothing)
            Using b As Gdi.Bitmap = Pixels.ToBitmap(argb, width, height)
                Save(b, filePath, format, params)
            End Using
        End Sub

        Friend Sub SaveRgb24(argb As Integer(), width As Integer, height As Integer, filePath As String, format As GdiImaging.ImageFormat)
            Using b As New Gdi.Bitmap(width, height, GdiImaging.PixelFormat.Format24bppRgb)
                Dim data As GdiImaging.BitmapData = b.LockBits(New Gdi.Rectangle(0, 0, width, height), GdiImaging.ImageLockMode.WriteOnly, b.PixelFormat)
                Dim row(data.Stride - 1) As Byte
                For y As Integer = 0 To height - 1
                    For x As Integer = 0 To width - 1
                        Dim p As Integer = argb(y * width + x)
                        row(3 * x) = CByte(p And 255) : row(3 * x + 1) = CByte((p >> 8) And 255) : row(3 * x + 2) = CByte((p >> 16) And 255)
                    Next
                    Marshal.Copy(row, 0, data.Scan0 + y * data.Stride, data.Stride)
                Next
                b.UnlockBits(data)
                Save(b, filePath, format, Nothing)
            End Using
        End Sub

        ''' <summary>An indexed picture of 2^bits median-cut colours (2 bits are written as 4, which libgdiplus has).</summary>
        Friend Sub SaveIndexed(argb As Integer(), bits As Integer, width As Integer, height As Integer, filePath As String, format As GdiImaging.ImageFormat)
            Dim index As Byte() = Nothing
            Dim palette As Gdi.Color() = Pixels.Quantize(argb, 1 << bits, index)
            Using b As Gdi.Bitmap = Pixels.Indexed(If(bits = 1, 1, If(bits <= 4, 4, 8)), palette, index, width, height)
                Save(b, filePath, format, Nothing)
            End Using
        End Sub

        ''' <summary>2^bits evenly spaced greys as an indexed picture.</summary>
        Friend Sub SaveGrey(argb As Integer(), bits As Integer, width As Integer, height As Integer, filePath As String, format As GdiImaging.ImageFormat)
            Dim levels As Integer = 1 << bits
            Dim palette(levels - 1) As Gdi.Color
            For k As Integer = 0 To levels - 1
                Dim v As Integer = k * 255 \ (levels - 1)
                palette(k) = Gdi.Color.FromArgb(v, v, v)
            Next
            Dim index(argb.Length - 1) As Byte
            For i As Integer = 0 To argb.Length - 1
                index(i) = CByte((Pixels.Luma(argb(i)) * (levels - 1) + 127) \ 255)
            Next
            Using b As Gdi.Bitmap = Pixels.Indexed(If(bits = 1, 1, If(bits <= 4, 4, 8)), palette, index, width, height)
                Save(b, filePath, format, Nothing)
            End Using
        End Sub

        ''' <summary>A 16-bit BMP (5 bits each of red, green and blue, bottom row first), which libgdiplus does not write.</summary>
        Friend Sub SaveBmp16(argb As Integer(), width As Integer, height As Integer, filePath As String)
            Dim stride As Integer = ((width * 2 + 3) \ 4) * 4
            Using w As New BinaryWriter(File.Create(filePath))
                w.Write(CByte(AscW("B"c))) : w.Write(CByte(AscW("M"c)))
                w.Write(54 + stride * height) : w.Write(0) : w.Write(54)
                w.Write(40) : w.Write(width) : w.Write(height) : w.Write(CShort(1)) : w.Write(CShort(16))
                w.Write(0) : w.Write(stride * height) : w.Write(3780) : w.Write(3780) : w.Write(0) : w.Write(0)
                Dim row(stride - 1) As Byte
                For y As Integer = height - 1 To 0 Step -1
                    For x As Integer = 0 To width - 1
                        Dim p As Integer = argb(y * width + x)
                        Dim v As Integer = (Five(p >> 16) << 10) Or (Five(p >> 8) << 5) Or Five(p)
                        row(2 * x) = CByte(v And 255) : row(2 * x + 1) = CByte(v >> 8)
                    Next
                    w.Write(row)
                Next
            End Using
        End Sub

        Private Function Five(channel As Integer) As Integer
            Return ((channel And 255) * 31 + 127) \ 255
        End Function

        Private Sub Save(b As Gdi.Bitmap, filePath As String, format As GdiImaging.ImageFormat, params As GdiImaging.EncoderParameters)
            Dim codec As GdiImaging.ImageCodecInfo = GdiImaging.ImageCodecInfo.GetImageEncoders().First(Function(c) c.FormatID = format.Guid)
            b.Save(filePath, codec, params)
        End Sub
    End Module
End Namespace
