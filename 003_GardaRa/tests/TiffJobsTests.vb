Imports System.Drawing.Imaging
Imports BitMiracle.LibTiff.Classic

' The multi-page TIFF jobs and the background batch calls through EvsaRexToolKits, unlicensed (IsVLD False).
<Collection("AppPath")>
Public Class TiffJobsTests
    Private ReadOnly dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "tiffjobs" & Guid.NewGuid().ToString("N"))).FullName

    Private Function Picture(name As String, w As Integer, h As Integer, c As Color) As String
        Using b As New Bitmap(w, h)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(c)
                g.FillRectangle(Brushes.White, 10, 10, 10, 10)
            End Using
            b.Save(Path.Combine(dir, name), ImageFormat.Png)
        End Using
        Return Path.Combine(dir, name)
    End Function

    ' An LZW TIFF whose pages are the colours given, 40 × 30 then 50 × 20 and so on, each with a white square at 10, 10.
    Private Function Tiff4(ParamArray colours As Color()) As String
        Dim f As String = Path.Combine(dir, "in.tif")
        Using t As Tiff = Tiff.Open(f, "w")
            For n As Integer = 0 To colours.Length - 1
                Dim w As Integer = 40 + 10 * (n Mod 2), h As Integer = 30 - 10 * (n Mod 2), line(w * 3 - 1) As Byte
                t.SetField(TiffTag.IMAGEWIDTH, w) : t.SetField(TiffTag.IMAGELENGTH, h) : t.SetField(TiffTag.BITSPERSAMPLE, 8)
                t.SetField(TiffTag.SAMPLESPERPIXEL, 3) : t.SetField(TiffTag.PHOTOMETRIC, Photometric.RGB) : t.SetField(TiffTag.COMPRESSION, Compression.LZW)
                t.SetField(TiffTag.PLANARCONFIG, PlanarConfig.CONTIG) : t.SetField(TiffTag.ROWSPERSTRIP, h)
                For y As Integer = 0 To h - 1
                    For x As Integer = 0 To w - 1
                        Dim c As Color = If(x >= 10 And x < 20 And y >= 10 And y < 20, Color.White, colours(n))
                        line(x * 3) = c.R : line(x * 3 + 1) = c.G : line(x * 3 + 2) = c.B
                    Next
                    t.WriteScanline(line, y)
                Next
                t.WriteDirectory()
            Next
        End Using
        Return f
    End Function

    ' Each page as "width×height compression bits" and its colour at x, y.
    Private Function Pages(tif As String, x As Integer, y As Integer) As String()
        Dim info As New List(Of String)
        Using t As Tiff = Tiff.Open(tif, "r"), b As New Bitmap(tif)
            Do
                b.SelectActiveFrame(FrameDimension.Page, info.Count)
                info.Add(t.GetField(TiffTag.IMAGEWIDTH)(0).ToInt() & "x" & t.GetField(TiffTag.IMAGELENGTH)(0).ToInt() & " " &
                         CType(t.GetField(TiffTag.COMPRESSION)(0).ToInt(), Compression).ToString() & " " & t.GetField(TiffTag.BITSPERSAMPLE)(0).ToInt() & " " &
                         Hex(New Bitmap(b).GetPixel(x, y).ToArgb() And &HFFFFFF))
            Loop While t.ReadDirectory()
        End Using
        Return info.ToArray()
    End Function

    Private Function Near(page As String, c As Color) As Boolean
        Dim v As Integer = Convert.ToInt32(page.Split(" "c).Last(), 16)
        Return Math.Abs((v >> 16) - c.R) < 40 And Math.Abs((v >> 8 And 255) - c.G) < 40 And Math.Abs((v And 255) - c.B) < 40
    End Function

    ' A folder of pictures (one palette-indexed) becomes an LZW TIFF, a page a picture in name order.
    <Fact>
    Public Sub CreateTiffWritesTheFolderAsPages()
        Dim fold As String = Directory.CreateDirectory(Path.Combine(dir, "fold")).FullName
        Picture("fold/b.png", 50, 20, Color.Lime) : Picture("fold/c.jpg", 30, 30, Color.Blue)
        Using b As New Bitmap(20, 25, PixelFormat.Format1bppIndexed)
            b.Save(Path.Combine(fold, "a.png"), ImageFormat.Png)
        End Using
        Call New GardaRa.EvsaRexToolKits().CreateTiff(Nothing, "", Path.Combine(dir, "out.tif"), InputFold:=fold, CompressMode:=1)
        Assert.Equal({"20x25 LZW 8 0", "50x20 LZW 8 FF00"}, Pages(Path.Combine(dir, "out.tif"), 1, 1).Take(2).ToArray())
        Assert.StartsWith("30x30 LZW 8", Pages(Path.Combine(dir, "out.tif"), 1, 1)(2))
    End Sub

    ' Frame by frame: pages are added to the Tiff the first call started, and the second overload ends the file.
    <Fact>
    Public Sub CreateTiffAddsPagesFrameByFrame()
        Dim tk As New GardaRa.EvsaRexToolKits(), t As Image = Nothing, started As Boolean, out As String = Path.Combine(dir, "fr.tif")
        tk.CreateTiff(t, "", out, New Bitmap(Picture("1.png", 40, 30, Color.Red)), started, CompressMode:=4, SaveMe:=False)
        tk.CreateTiff(t, "", out, New Bitmap(Picture("2.png", 50, 20, Color.Blue)), started, CompressMode:=4, SaveMe:=False)
        Assert.True(tk.CreateTiff(t, out))
        Assert.Equal({"40x30 CCITTRLE 1 0", "50x20 CCITTRLE 1 0"}, Pages(out, 1, 1))
        Assert.Equal({"40x30 CCITTRLE 1 FFFFFF", "50x20 CCITTRLE 1 FFFFFF"}, Pages(out, 12, 12))
    End Sub

    ' A picture is added after the pages of an existing file, which keep their own content.
    <Fact>
    Public Sub CreateTiffAppendsToAnExistingFile()
        Dim tif As String = Tiff4(Color.Red, Color.Lime)
        Call New GardaRa.EvsaRexToolKits().CreateTiff(Nothing, Picture("3.png", 30, 30, Color.Blue), tif, CompressMode:=1)
        Assert.Equal({"40x30 LZW 8 FF0000", "50x20 LZW 8 FF00", "30x30 LZW 8 FF"}, Pages(tif, 1, 1))
        ' Rebuilt without saving, then ended by a later call: the output gets both pictures.
        Dim tk As New GardaRa.EvsaRexToolKits(), t As Image = Nothing
        tk.CreateTiff(t, Picture("4.png", 30, 30, Color.Lime), tif, CompressMode:=1, SaveMe:=False)
        tk.CreateTiff(t, Picture("5.png", 30, 30, Color.Red), tif, CompressMode:=1)
        Assert.Equal({"30x30 LZW 8 FF00", "30x30 LZW 8 FF0000"}, Pages(tif, 1, 1).Skip(3).ToArray())
    End Sub

    ' CreateTiffFromFold makes a new file from a folder, then adds a second folder to it.
    <Fact>
    Public Sub CreateTiffFromFoldAddsFolderPages()
        Dim tk As New GardaRa.EvsaRexToolKits(), out As String = Path.Combine(dir, "ff.tif")
        Directory.CreateDirectory(Path.Combine(dir, "f1")) : Directory.CreateDirectory(Path.Combine(dir, "f2"))
        Picture("f1/a.png", 40, 30, Color.Red) : Picture("f1/b.png", 50, 20, Color.Lime) : Picture("f2/a.png", 30, 30, Color.Blue)
        tk.CreateTiffFromFold(out, Path.Combine(dir, "f1"), CompressMode:=0)
        tk.CreateTiffFromFold(out, Path.Combine(dir, "f2"), CompressMode:=0)
        Assert.Equal({"40x30 NONE 8 FF0000", "50x20 NONE 8 FF00", "30x30 NONE 8 FF"}, Pages(out, 1, 1))
    End Sub

    ' The logo and the plain text go on the first half of the pages (the trial limit), in the compression asked for.
    <Fact>
    Public Sub AddLogoTextToTiffStampsTheFirstHalfOfThePages()
        Dim tif As String = Tiff4(Color.Navy, Color.Teal, Color.Maroon, Color.Olive)
        Call New GardaRa.EvsaRexToolKits().AddLogoTextToTiff(tif, Path.Combine(dir, "l.tif"), Nothing, Picture("logo.png", 4, 4, Color.Black), Nothing, "HH", 1, 1, 1, 0, 0, 22, 8, "DejaVu Sans", 12, 255, 255, 0, CompressMode:=0)
        Assert.Equal({"40x30 NONE 8 0", "50x20 NONE 8 0", "40x30 NONE 8 0", "50x20 NONE 8 808000"}, Pages(Path.Combine(dir, "l.tif"), 2, 2))
        Using b As New Bitmap(Path.Combine(dir, "l.tif"))
            Assert.Contains(Enumerable.Range(22, 18).Select(Function(x) b.GetPixel(x, 15)), Function(c) c.R > 200 And c.G > 200 And c.B < 80)
        End Using
    End Sub

    ' SplitTiff writes half the pages (the trial limit); GetTiffFrames counts them; GetSaveCurrentTifFrame saves the
    ' page asked for, or the last one for an index past the end.
    <Fact>
    Public Sub SplitTiffAndGetSaveCurrentTifFrameReadThePages()
        Dim tif As String = Tiff4(Color.Red, Color.Lime, Color.Blue, Color.Navy), tk As New GardaRa.EvsaRexToolKits()
        Assert.Equal(4, tk.GetTiffFrames(tif))
        Assert.Equal(2, tk.SplitTiff(tif, dir, "p", "png"))
        Using b As New Bitmap(Path.Combine(dir, "p_1.png"))
            Assert.Equal(New Size(50, 20), b.Size)
        End Using
        Dim n As Integer
        Assert.Equal(New Size(50, 20), tk.GetSaveCurrentTifFrame(tif, 9, Path.Combine(dir, "last.png"), "", n).Size)
        Using b As New Bitmap(Path.Combine(dir, "last.png"))
            Assert.Equal(&HFF000080, b.GetPixel(1, 1).ToArgb())
            Assert.Equal(4, n)
        End Using
    End Sub

    ' CropTiff cuts the same rectangle out of each page it cuts (half of them, the trial limit) and centres it on the canvas.
    <Fact>
    Public Sub CropTiffCutsEveryPageAtTheGivenPlace()
        Dim tif As String = Tiff4(Color.Red, Color.Lime, Color.Blue, Color.Navy)
        Assert.Equal(2, New GardaRa.EvsaRexToolKits().CropTiff(tif, Path.Combine(dir, "c.tif"), Picture("canvas.png", 4, 4, Color.Black), 5, 5, 10, 10, CompressMode:=1, PercentCutMode:=False))
        ' The cut 5, 5, 10 × 10 holds the white square's corner from 5, 5 on and lands at 20, 10 on the 50 × 30 canvas.
        Dim white As String() = Pages(Path.Combine(dir, "c.tif"), 27, 17), page As String() = Pages(Path.Combine(dir, "c.tif"), 21, 11)
        Assert.Equal(4, white.Length)
        Assert.All(white, Sub(p) Assert.StartsWith("50x30 LZW 8 ", p))
        Assert.True(Near(white(0), Color.White) And Near(white(1), Color.White) And Near(page(1), Color.Lime), String.Join(", ", white.Concat(page)))
    End Sub

    ' From 10 pages up the pages keep their order (the trial limit writes 11 of 12), and a later, shorter call writes only its own pages.
    <Fact>
    Public Sub CropTiffKeepsThePageOrderAndOnlyItsOwnPages()
        Dim tk As New GardaRa.EvsaRexToolKits(), canvas As String = Picture("canvas.png", 4, 4, Color.Black)
        tk.CropTiff(Tiff4(Enumerable.Range(0, 12).Select(Function(n) Color.FromArgb(n * 20, 0, 0)).ToArray()), Path.Combine(dir, "c12.tif"), canvas, 0, 0, 100, 100)
        Assert.Equal(Enumerable.Range(0, 11), Pages(Path.Combine(dir, "c12.tif"), 30, 15).Select(Function(p) CInt(Math.Round((Convert.ToInt32(p.Split(" "c).Last(), 16) >> 16) / 20))))
        tk.CropTiff(Tiff4(Color.Red, Color.Lime, Color.Blue), Path.Combine(dir, "c3.tif"), canvas, 0, 0, 100, 100)
        Assert.Equal(3, Pages(Path.Combine(dir, "c3.tif"), 30, 15).Length)
    End Sub

    ' ImageConverter to a TIFF writes the compression asked.
    <Fact>
    Public Sub ImageConverterWritesTheTiffCompressionAsked()
        Assert.True(New GardaRa.EvsaRexToolKits().ImageConverter(Picture("p.png", 40, 30, Color.Red), Path.Combine(dir, "p.tif"), 1))
        Assert.Equal({"40x30 LZW 8 FF0000"}, Pages(Path.Combine(dir, "p.tif"), 1, 1))
    End Sub

    ' GIF frames become CCITT4 (T.6) pages.
    <Fact>
    Public Sub ConvertGifToTiffMakesAPagePerFrame()
        Dim tk As New GardaRa.EvsaRexToolKits(), gif As String = Path.Combine(dir, "in.gif")
        tk.CreateGif(Nothing, gif, Picture("canvas.png", 4, 4, Color.Black), 0, 100, Picture("1.png", 40, 30, Color.Black) & vbCrLf & Picture("2.png", 40, 30, Color.Yellow) & vbCrLf & Picture("3.png", 40, 30, Color.Blue))
        tk.ConvertGifToTiff(gif, Path.Combine(dir, "g.tif"), 3)
        Assert.Equal({"40x30 CCITT_T6 1 0", "40x30 CCITT_T6 1 FFFFFF", "40x30 CCITT_T6 1 0"}, Pages(Path.Combine(dir, "g.tif"), 1, 1))
    End Sub

    ' The background calls copy their arguments for the worker, which leaves its result in ThreadDoResult and sets ThrdHasExit.
    <Fact>
    Public Sub ThreadCallsEndWithTheirResult()
        Dim tk As New GardaRa.EvsaRexToolKits(), tif As String = Tiff4(Color.Red, Color.Lime, Color.Blue, Color.Navy)
        Dim wait = Function() As String
                       Dim t As Date = Date.Now.AddSeconds(60)
                       Do Until tk.ThrdHasExit Or Date.Now > t
                           Threading.Thread.Sleep(50)
                       Loop
                       Return tk.ThreadDoResult
                   End Function
        tk.ThreadForCutMultipageImageFrames(tif, Path.Combine(dir, "cut.tif"), 5, 5, 10, 10, PercentCutMode:=False, ToGray:=True, TiffCompressMode:=1, BackCanvasFile:=Picture("canvas.png", 4, 4, Color.Black))
        Assert.Equal("2", wait())
        Dim c As Color = New Bitmap(Path.Combine(dir, "cut.tif")).GetPixel(21, 11)
        Assert.True(Math.Abs(CInt(c.R) - c.G) < 8 And Math.Abs(CInt(c.G) - c.B) < 8 And c.R > 50, c.ToString())
        tk.ThreadForExtractAllImageFrames(tif, dir, "png", SaveName:="x")
        Assert.Equal("2", wait())
        Assert.True(File.Exists(Path.Combine(dir, "x_1.png")))
        tk.ThreadForImageMulCuts(Picture("m.png", 40, 30, Color.Red), dir, "m", "png", "0,0,10,10" & vbCr & "10,10,10,10" & vbCr, False)
        Assert.Equal("2", wait())
        Assert.Equal(&HFFFFFFFF, New Bitmap(Path.Combine(dir, "m", "m_2.png")).GetPixel(1, 1).ToArgb())
    End Sub
End Class
