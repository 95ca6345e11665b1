Imports System.Drawing.Imaging

' The animated-GIF jobs through EvsaRexToolKits, unlicensed (IsVLD False), on small pictures made here. The GIF and
' TIFF tests share one collection: they run one at a time, as their jobs share work folders beside the program.
<Collection("AppPath")>
Public Class GifJobsTests
    Private ReadOnly dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "gifjobs" & Guid.NewGuid().ToString("N"))).FullName

    Private Function Picture(name As String, w As Integer, h As Integer, c As Color) As String
        Using b As New Bitmap(w, h)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(c)
            End Using
            b.Save(Path.Combine(dir, name), ImageFormat.Png)
        End Using
        Return Path.Combine(dir, name)
    End Function

    ' Size of the first frame, then the colour at x, y of each frame.
    Private Function Frames(gif As String, x As Integer, y As Integer, ByRef size As Size) As Color()
        Using b As New Bitmap(gif)
            size = b.Size
            Dim n As Integer = b.GetFrameCount(FrameDimension.Time), cs(n - 1) As Color
            For i As Integer = 0 To n - 1
                b.SelectActiveFrame(FrameDimension.Time, i)
                cs(i) = New Bitmap(b).GetPixel(x, y)
            Next
            Return cs
        End Using
    End Function

    Private Function Rgb(c As Color) As Integer
        Return c.ToArgb() And &HFFFFFF
    End Function

    ' A CR/LF list of three pictures of different sizes: three frames of the largest size, each centred on the canvas.
    <Fact>
    Public Sub CreateGifCentresEveryListedPictureOnTheCanvas()
        Dim canvas As String = Picture("canvas.png", 4, 4, Color.Yellow), gif As String = Path.Combine(dir, "list.gif")
        Dim list As String = Picture("g.png", 40, 50, Color.Lime) & vbCrLf & Picture("r.png", 60, 40, Color.Red) & vbCrLf & Picture("b.png", 30, 30, Color.Blue)
        Call New GardaRa.EvsaRexToolKits().CreateGif(Nothing, gif, canvas, 0, 300, list)
        Dim size As Size, mid As Color() = Frames(gif, 30, 25, size), corner As Color() = Frames(gif, 0, 0, size)
        Assert.Equal(New Size(60, 50), size)
        Assert.Equal({&HFF00, &HFF0000, &HFF}, mid.Select(AddressOf Rgb).ToArray())
        Assert.True(corner(0).R > 240 And corner(0).G > 240 And corner(0).B < 16)
        Using b As New Bitmap(gif)
            Assert.Equal(30, BitConverter.ToInt32(b.GetPropertyItem(&H5100).Value, 0))
        End Using
    End Sub

    ' A folder: the frames follow the file names, on the canvas (BackCanvas) scaled to the largest picture.
    <Fact>
    Public Sub CreateGifFromFoldTakesThePicturesInNameOrderOnTheCanvas()
        Dim canvas As String = Picture("canvas.png", 4, 4, Color.Yellow), fold As String = Directory.CreateDirectory(Path.Combine(dir, "fold")).FullName
        Picture("fold/c.png", 30, 30, Color.Blue) : Picture("fold/a.png", 40, 50, Color.Lime) : Picture("fold/b.png", 60, 40, Color.Red)
        Call New GardaRa.EvsaRexToolKits().CreateGifFromFold(Path.Combine(dir, "f.gif"), canvas, fold)
        Dim size As Size, mid As Color() = Frames(Path.Combine(dir, "f.gif"), 30, 25, size), corner As Color() = Frames(Path.Combine(dir, "f.gif"), 0, 0, size)
        Assert.Equal({&HFF00, &HFF0000, &HFF}, mid.Select(AddressOf Rgb).ToArray())
        Assert.True(corner(0).R > 240 And corner(0).G > 240 And corner(0).B < 16)
    End Sub

    ' SplitGif writes each frame to SaveName_i.ext; GetGifFrames counts them.
    <Fact>
    Public Sub SplitGifWritesEveryFrame()
        Dim gif As String = Path.Combine(dir, "three.gif"), tk As New GardaRa.EvsaRexToolKits()
        tk.CreateGif(Nothing, gif, Picture("canvas.png", 4, 4, Color.Yellow), 0, 100, Picture("g.png", 20, 10, Color.Lime) & vbCrLf & Picture("r.png", 20, 10, Color.Red) & vbCrLf & Picture("b.png", 20, 10, Color.Blue))
        Assert.Equal(3, tk.GetGifFrames(gif))
        Assert.Equal(3, tk.SplitGif(gif, Path.Combine(dir, "out"), "f", "png"))
        Using b As New Bitmap(Path.Combine(dir, "out", "f_2.png"))
            Assert.Equal(&HFF, Rgb(b.GetPixel(5, 5)))
        End Using
    End Sub

    ' The logo and the plain text (at the size given as Fontize) go on the frames, and every frame is kept.
    <Fact>
    Public Sub AddLogoTextToGiffStampsLogoAndTextOnEveryFrame()
        Dim gif As String = Path.Combine(dir, "in.gif"), tk As New GardaRa.EvsaRexToolKits()
        tk.CreateGif(Nothing, gif, Picture("canvas.png", 4, 4, Color.Yellow), 0, 150, String.Join(vbCrLf, {Picture("1.png", 40, 30, Color.Navy), Picture("2.png", 40, 30, Color.Teal), Picture("3.png", 40, 30, Color.Maroon), Picture("4.png", 40, 30, Color.Gray)}))
        tk.AddLogoTextToGiff(gif, Path.Combine(dir, "out.gif"), 0, 150, Nothing, Picture("logo.png", 6, 6, Color.White), Nothing, "HH", 1, 2, 2, 0, 0, 0, 12, "DejaVu Sans", 14, 255, 255, 0)
        Dim size As Size, logo As Color() = Frames(Path.Combine(dir, "out.gif"), 4, 4, size)
        Assert.Equal(4, logo.Length)
        Assert.All(logo, Sub(c) Assert.Equal(&HFFFFFF, Rgb(c)))
        Using b As New Bitmap(Path.Combine(dir, "out.gif"))
            ' Yellow text of 14 px reaches row 20; at the field's size 0 no font could be made.
            Assert.Contains(Enumerable.Range(0, 40).Select(Function(x) b.GetPixel(x, 20)), Function(c) c.R > 200 And c.G > 200 And c.B < 80)
        End Using
    End Sub

    ' The TIFF pages become frames of the largest page size, centred on the canvas.
    <Fact>
    Public Sub ConvertTiffToGifMakesAFramePerPage()
        Dim tif As String = Path.Combine(dir, "in.tif"), tk As New GardaRa.EvsaRexToolKits()
        Directory.CreateDirectory(Path.Combine(dir, "pages"))
        Picture("pages/1.png", 40, 30, Color.Red) : Picture("pages/2.png", 50, 20, Color.Lime)
        tk.CreateTiffFromFold(tif, Path.Combine(dir, "pages"), CompressMode:=1)
        tk.ConvertTiffToGif(tif, Path.Combine(dir, "t.gif"), Picture("canvas.png", 4, 4, Color.Yellow), 0, 400)
        Dim size As Size, mid As Color() = Frames(Path.Combine(dir, "t.gif"), 25, 15, size), edge As Color() = Frames(Path.Combine(dir, "t.gif"), 0, 0, size)
        Assert.Equal(New Size(50, 30), size)
        Assert.Equal({&HFF0000, &HFF00}, mid.Select(AddressOf Rgb).ToArray())
        Assert.True(edge(0).R > 240 And edge(0).B < 16)
    End Sub

    ' CropGif cuts each frame (here 5, 5, 20 × 20 pixels) and centres the cut on the canvas; the transparent colour stays.
    <Fact>
    Public Sub CropGifCutsEveryFrame()
        Dim gif As String = Path.Combine(dir, "in.gif"), tk As New GardaRa.EvsaRexToolKits()
        Using b As New Bitmap(60, 50)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(Color.Red) : g.FillRectangle(Brushes.White, 5, 5, 10, 10)
            End Using
            b.Save(Path.Combine(dir, "w.png"), ImageFormat.Png)
        End Using
        tk.CreateGif(Nothing, gif, Picture("canvas.png", 4, 4, Color.Yellow), 0, 100, Path.Combine(dir, "w.png") & vbCrLf & Picture("b.png", 60, 50, Color.Blue))
        tk.CropGif(gif, Path.Combine(dir, "c.gif"), Path.Combine(dir, "canvas.png"), 5, 5, 20, 20, False, 0, 100, TransRed:=0, TransGreen:=0, TransBlue:=255)
        Dim size As Size, cut As Color() = Frames(Path.Combine(dir, "c.gif"), 20, 15, size), outside As Color() = Frames(Path.Combine(dir, "c.gif"), 5, 5, size)
        Assert.Equal(New Size(60, 50), size)
        Assert.Equal(&HFFFFFF, Rgb(cut(0)))
        Assert.Equal(0, cut(1).A)
        Assert.True(outside(0).R > 240 And outside(0).G > 240 And outside(0).B < 16)
    End Sub

    ' From 10 frames up CropGif keeps the frames in order (the trial limit keeps 6 of 12).
    <Fact>
    Public Sub CropGifKeepsTheFrameOrder()
        Dim gif As String = Path.Combine(dir, "12.gif"), age As New Gif.Components.AnimatedGifEncoder()
        age.Start(gif)
        For n As Integer = 0 To 11
            Using b As New Bitmap(Picture(n & ".png", 30, 20, Color.FromArgb(n * 20, 0, 0)))
                age.AddFrame(b)
            End Using
        Next
        age.Finish()
        Dim size As Size
        Call New GardaRa.EvsaRexToolKits().CropGif(gif, Path.Combine(dir, "c.gif"), Picture("canvas.png", 4, 4, Color.Yellow), 0, 0, 100, 100)
        Assert.Equal(Enumerable.Range(0, 6), Frames(Path.Combine(dir, "c.gif"), 1, 1, size).Select(Function(c) CInt(Math.Round(c.R / 20))))
    End Sub
End Class
