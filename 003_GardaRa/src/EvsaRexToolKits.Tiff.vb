Imports System.Drawing.Imaging
Imports LibTiff = BitMiracle.LibTiff.Classic

Partial Public Class EvsaRexToolKits

    ' GDI+ on Windows writes a multi-page TIFF through Save (MultiFrame), SaveAdd (FrameDimensionPage) and SaveAdd
    ' (Flush); libgdiplus (Mono) has no SaveAdd and writes every TIFF uncompressed. The pages are written here by
    ' LibTiff.NET instead, each one complete when written, in the compression CompressMode names: 0 none, 1 LZW, and
    ' 2 CCITT3, 3 CCITT4, 4 RLE (CCITT modified Huffman), these three black and white as GDI+ writes them.
    ' With File given, Page starts that file and the image the caller goes on adding to (Started) keeps its name in
    ' Tag; without, Page is added to the file Started began.
    Private Shared Sub SaveTiffPage(ByVal Started As Image, ByVal Page As Image, ByVal CompressMode As Integer, Optional ByVal File As String = "")
        If File <> "" Then Started.Tag = File
        Dim w As Integer = Page.Width, h As Integer = Page.Height, bilevel As Boolean = CompressMode >= 2 And CompressMode <= 4
        Dim rgb(w * h * 3 - 1) As Byte
        Using b As New Bitmap(w, h, PixelFormat.Format24bppRgb)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(Color.White)
                g.DrawImage(Page, New Rectangle(0, 0, w, h))
            End Using
            Dim data As BitmapData = b.LockBits(New Rectangle(0, 0, w, h), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb)
            For y As Integer = 0 To h - 1
                Runtime.InteropServices.Marshal.Copy(data.Scan0 + y * data.Stride, rgb, y * w * 3, w * 3)
            Next
            b.UnlockBits(data)
        End Using
        Using tif As LibTiff.Tiff = LibTiff.Tiff.Open(CStr(Started.Tag), If(File <> "", "w", "a"))
            If tif Is Nothing Then Throw New IO.IOException("Cannot write " & CStr(Started.Tag))
            tif.SetField(LibTiff.TiffTag.IMAGEWIDTH, w)
            tif.SetField(LibTiff.TiffTag.IMAGELENGTH, h)
            tif.SetField(LibTiff.TiffTag.XRESOLUTION, Page.HorizontalResolution)
            tif.SetField(LibTiff.TiffTag.YRESOLUTION, Page.VerticalResolution)
            tif.SetField(LibTiff.TiffTag.RESOLUTIONUNIT, LibTiff.ResUnit.INCH)
            tif.SetField(LibTiff.TiffTag.SUBFILETYPE, LibTiff.FileType.PAGE)
            tif.SetField(LibTiff.TiffTag.PLANARCONFIG, LibTiff.PlanarConfig.CONTIG)
            tif.SetField(LibTiff.TiffTag.ROWSPERSTRIP, h)
            Dim schemes As LibTiff.Compression() = {LibTiff.Compression.NONE, LibTiff.Compression.LZW, LibTiff.Compression.CCITTFAX3, LibTiff.Compression.CCITTFAX4, LibTiff.Compression.CCITTRLE}
            tif.SetField(LibTiff.TiffTag.COMPRESSION, schemes(If(CompressMode >= 0 And CompressMode <= 4, CompressMode, 0)))
            tif.SetField(LibTiff.TiffTag.BITSPERSAMPLE, If(bilevel, 1, 8))
            tif.SetField(LibTiff.TiffTag.SAMPLESPERPIXEL, If(bilevel, 1, 3))
            tif.SetField(LibTiff.TiffTag.PHOTOMETRIC, If(bilevel, LibTiff.Photometric.MINISWHITE, LibTiff.Photometric.RGB))
            Dim line(If(bilevel, (w + 7) \ 8, w * 3) - 1) As Byte
            For y As Integer = 0 To h - 1
                Array.Clear(line, 0, line.Length)
                For x As Integer = 0 To w - 1
                    Dim k As Integer = (y * w + x) * 3 ' GDI+ keeps B, G, R
                    If Not bilevel Then
                        line(x * 3) = rgb(k + 2) : line(x * 3 + 1) = rgb(k + 1) : line(x * 3 + 2) = rgb(k)
                    ElseIf CInt(rgb(k + 2)) * 299 + CInt(rgb(k + 1)) * 587 + CInt(rgb(k)) * 114 < 128000 Then
                        line(x \ 8) = line(x \ 8) Or CByte(&H80 >> (x Mod 8))
                    End If
                Next
                tif.WriteScanline(line, y)
            Next
            tif.WriteDirectory()
        End Using
    End Sub
End Class
