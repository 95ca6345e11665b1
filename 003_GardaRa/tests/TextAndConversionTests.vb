Public Class TextAndConversionTests
    Private Shared Function Blue(w As Integer, h As Integer) As Bitmap
        Dim b As New Bitmap(w, h)
        Using g As Graphics = Graphics.FromImage(b)
            g.Clear(Color.Blue)
        End Using
        Return b
    End Function

    ' Pixels of colour c: their count and bounding box (Left, Top, Right, Bottom).
    Private Shared Function Find(b As Bitmap, c As Color) As Tuple(Of Integer, Rectangle)
        Dim n As Integer, l As Integer = b.Width, t As Integer = b.Height, r As Integer = -1, btm As Integer = -1
        For y = 0 To b.Height - 1
            For x = 0 To b.Width - 1
                If b.GetPixel(x, y).ToArgb() = c.ToArgb() Then n += 1 : l = Math.Min(l, x) : t = Math.Min(t, y) : r = Math.Max(r, x) : btm = Math.Max(btm, y)
            Next
        Next
        Return Tuple.Create(n, Rectangle.FromLTRB(l, t, r, btm))
    End Function

    ' PrintOpacityText measures the text on a picture passed as BackImg (no BackFile) and blends it at half opacity
    ' inside x, y, TW, TH; PrintText's rotated cut-out outline, and outlined text's white fill, turn about its own x, y.
    <Fact>
    Public Sub PrintsOpacityAndRotatedCutOutText()
        Dim tk As New GardaRa.EvsaRexToolKits(), tw As Long, th As Long
        Dim pic As Bitmap = tk.PrintOpacityText("", "HELLO", 10, 10, "DejaVu Sans", 20, 255, 255, 0, False, False, False, False, tw, th, 128, "", Blue(200, 100))
        Dim half = Find(pic, Color.FromArgb(128, 128, 127))
        Assert.True(half.Item1 > 50 AndAlso tw > 40 AndAlso th > 15)
        Assert.True(half.Item2.Left >= 10 AndAlso half.Item2.Top >= 10 AndAlso half.Item2.Right < 10 + tw AndAlso half.Item2.Bottom < 10 + th)
        Dim cut As Bitmap = tk.PrintText("", "HI", 60, 10, "DejaVu Sans", 20, 255, 255, 0, 255, True, True, False, False, False, 0, 0, 0, 0, 0, False, 0, 0, 0, 0, 5.0F, Blue(200, 100))
        Dim outline = Find(cut, Color.Yellow)
        Assert.True(outline.Item1 > 5 AndAlso outline.Item2.Left >= 55 AndAlso outline.Item2.Left < 70 AndAlso outline.Item2.Top < 25)
        ' Outlined white text turned 90 degrees: the fill turns with the outline, down and to the left of x, y.
        Dim turned = Find(tk.PrintText("", "HI", 60, 10, "DejaVu Sans", 20, 0, 0, 0, 255, False, True, False, False, False, 0, 0, 0, 0, 0, False, 0, 0, 0, 0, 90.0F, Blue(200, 100), IsKLOkText:=True), Color.White)
        Assert.True(turned.Item1 > 20 AndAlso turned.Item2.Right < 58 AndAlso turned.Item2.Bottom > 30)
        ' Text wider than the picture: the picture is enlarged to hold it and shrunk back, so the whole line shows, smaller.
        Dim wide As Bitmap = tk.PrintText("", "HELLO WORLD", 0, 0, "DejaVu Sans", 40, 255, 255, 0, 255, False, False, False, False, False, 0, 0, 0, 0, 0, False, 0, 0, 0, 0, 0.0F, Blue(100, 50))
        Dim lit = From x In Enumerable.Range(0, wide.Width) From y In Enumerable.Range(0, wide.Height) Where wide.GetPixel(x, y).R > 128 AndAlso wide.GetPixel(x, y).B < 128 Select x, y
        Assert.True(lit.Max(Function(p) p.y) < 25 AndAlso lit.Max(Function(p) p.x) > 80)
    End Sub

    ' IamgeAddNoise adds 0..NoiseValue to each colour byte and saves the noisy picture to SaveFile.
    <Fact>
    Public Sub AddsNoiseAndSavesIt()
        Dim src As String = Path.GetTempFileName() & ".png", dst As String = Path.GetTempFileName() & ".png"
        Blue(50, 50).Save(src, Imaging.ImageFormat.Png)
        GardaRa.EvsaRexToolKits.IamgeAddNoise(src, 40, SaveFile:=dst)
        Using b As New Bitmap(dst)
            Dim changed As Integer
            For y = 0 To 49
                For x = 0 To 49
                    Dim c As Color = b.GetPixel(x, y)
                    Assert.True(c.R <= 40 AndAlso c.G <= 40 AndAlso c.B = 255)
                    If c.R > 0 Then changed += 1
                Next
            Next
            Assert.True(changed > 1000)
        End Using
        File.Delete(src) : File.Delete(dst)
    End Sub

    ' ImageConverter writes the format OutFile's extension names; MySetGetImgBit reports the source depth and writes 32 bits.
    <Fact>
    Public Sub ConvertsFormatAndBitDepth()
        Dim src As String = Path.GetTempFileName() & ".png", jpg As String = Path.GetTempFileName() & ".jpg", png32 As String = Path.GetTempFileName() & ".png"
        Using b24 As New Bitmap(40, 30, Imaging.PixelFormat.Format24bppRgb), g As Graphics = Graphics.FromImage(b24)
            g.Clear(Color.Blue)
            b24.Save(src, Imaging.ImageFormat.Png)
        End Using
        Dim tk As New GardaRa.EvsaRexToolKits(), bits As Integer
        Assert.True(tk.ImageConverter(src, jpg))
        Using j As Image = Image.FromFile(jpg)
            Assert.Equal(Imaging.ImageFormat.Jpeg.Guid, j.RawFormat.Guid)
        End Using
        Assert.True(tk.MySetGetImgBit(src, png32, 32, MyImageBit:=bits))
        Assert.Equal(24, bits)
        Using p As New Bitmap(png32)
            Assert.Equal(Imaging.PixelFormat.Format32bppArgb, p.PixelFormat)
            Assert.Equal(Color.Blue.ToArgb(), p.GetPixel(39, 29).ToArgb())
        End Using
        File.Delete(src) : File.Delete(jpg) : File.Delete(png32)
    End Sub

    ' SetImageDPI writes the resolution asked into a JPEG, a PNG and a TIFF, over the file it reads, and the picture stays.
    <Fact>
    Public Sub SetImageDpiWritesTheResolutionIntoTheFile()
        Dim tk As New GardaRa.EvsaRexToolKits()
        For Each kind In {Imaging.ImageFormat.Jpeg, Imaging.ImageFormat.Png, Imaging.ImageFormat.Tiff}
            Dim f As String = Path.GetTempFileName() & "." & kind.ToString(), xd, yd As Integer
            Using b As Bitmap = Blue(20, 10)
                b.Save(f, kind)
            End Using
            Assert.True(tk.SetImageDPI(f, 120, 240))
            Assert.True(tk.GetImageDPI(f, xd, yd))
            Assert.Equal({120, 240}, {xd, yd})
            Using b As New Bitmap(f)
                Assert.Equal(kind.Guid, b.RawFormat.Guid)
                Assert.True(b.Width = 20 And b.GetPixel(19, 9).B > 240 And b.GetPixel(19, 9).R < 16, kind.ToString())
            End Using
            File.Delete(f)
        Next
    End Sub

    ' Bytes and base64 (here with no "=" padding) become picture files.
    <Fact>
    Public Sub SavesBytesAndUnpaddedBase64()
        Dim ms As New MemoryStream()
        Using b As Bitmap = Blue(4, 3)
            b.SetPixel(1, 2, Color.Red)
            b.Save(ms, Imaging.ImageFormat.Bmp)
        End Using
        ' Zeros after the pixel data make the length a multiple of 3, so the base64 has no padding.
        Dim data As Byte() = ms.ToArray()
        ReDim Preserve data(data.Length + (3 - data.Length Mod 3) Mod 3 - 1)
        Dim fromBytes As String = Path.GetTempFileName() & ".bmp", fromText As String = Path.GetTempFileName() & ".bmp"
        Dim tk As New GardaRa.EvsaRexToolKits()
        tk.GetImageFromByteArrayAndSaveToFile(data, fromBytes)
        Dim text As String = Convert.ToBase64String(data)
        Assert.DoesNotContain("=", text)
        Assert.NotNull(tk.BASE64String_TO_IMG("data:image/bmp;base64," & text, fromText))
        For Each f In {fromBytes, fromText}
            Using b As New Bitmap(f)
                Assert.Equal(Color.Red.ToArgb(), b.GetPixel(1, 2).ToArgb())
                Assert.Equal(Color.Blue.ToArgb(), b.GetPixel(3, 0).ToArgb())
            End Using
            File.Delete(f)
        Next
    End Sub

    ' GetImageDPI reads a JPEG's JFIF density and GetImagePixel a pixel's RGB, each returning True.
    <Fact>
    Public Sub ReadsDpiAndPixel()
        Dim png As String = Path.GetTempFileName() & ".png", jpg As String = Path.GetTempFileName() & ".jpg"
        Using b As Bitmap = Blue(20, 10)
            b.SetPixel(7, 3, Color.FromArgb(10, 200, 30))
            b.Save(png, Imaging.ImageFormat.Png)
            b.Save(jpg, Imaging.ImageFormat.Jpeg)
        End Using
        ' JFIF APP0: density units 1 (dots per inch), 150 across, 200 down.
        Dim bytes As Byte() = File.ReadAllBytes(jpg)
        Assert.Equal("JFIF", Text.Encoding.ASCII.GetString(bytes, 6, 4))
        bytes(13) = 1 : bytes(14) = 0 : bytes(15) = 150 : bytes(16) = 0 : bytes(17) = 200
        File.WriteAllBytes(jpg, bytes)
        Dim tk As New GardaRa.EvsaRexToolKits(), xd, yd, r, g, bl As Integer
        Assert.True(tk.GetImageDPI(jpg, xd, yd))
        Assert.Equal({150, 200}, {xd, yd})
        Assert.True(tk.GetImagePixel(png, 7, 3, r, g, bl))
        Assert.Equal({10, 200, 30}, {r, g, bl})
        File.Delete(png) : File.Delete(jpg)
    End Sub
End Class
