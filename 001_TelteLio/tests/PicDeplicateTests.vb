''' <summary>
''' Runs TelteLio's mode 3 through Run and checks the files it writes. MakePicture draws a filled
''' picture with a dark-green ellipse and saves it as PNG or JPEG by extension. Mode3 fills the
''' fixed fields, including the text "Hello World" and its font, and varies only the picture,
''' folder, extension, copy count, logo and the no-new-folder flag. The first test expects a
''' subfolder named after the picture holding three photo-*.jpg copies with pairwise different MD5
''' sums, the source width, and dark text pixels five rows above the bottom. The second expects the
''' flag to write a single photo.png straight into the folder, with no subfolder made.
''' </summary>
Public Class PicDeplicateTests
    Private Shared Function MakePicture(folder As String, name As String, w As Integer, h As Integer, fill As Color) As String
        Dim file As String = Path.Combine(folder, name)
        Using b As New Bitmap(w, h), g As Graphics = Graphics.FromImage(b)
            g.Clear(fill)
            g.FillEllipse(Brushes.DarkGreen, 10, 10, w \ 2, h \ 2)
            b.Save(file, If(name.EndsWith(".png"), Imaging.ImageFormat.Png, Imaging.ImageFormat.Jpeg))
        End Using
        Return file
    End Function

    ''' <summary>Fields 3 to 19 of mode 3, after the mode, the picture and the output folder.</summary>
    Private Shared Function Mode3(pic As String, outDir As String, ext As String, count As Integer, logo As String, noNewFold As Boolean) As Integer
        Return Run("3", pic, outDir, ext, count.ToString(), "1", "0", logo, "Hello World", "DejaVu Sans", "16", "200", "1",
                   logo, "0", "0", "90", "True", "30", If(noNewFold, "1", "0"))
    End Function

    <Fact>
    Public Sub Mode3WritesDifferingWatermarkedCopiesInAFolderNamedAfterThePicture()
        Dim d As String = NewFolder(), pic As String = MakePicture(d, "photo.jpg", 240, 180, Color.SkyBlue)
        Dim logo As String = MakePicture(d, "logo.jpg", 60, 40, Color.Yellow), outDir As String = Path.Combine(d, "out")
        Directory.CreateDirectory(outDir)
        Assert.Equal(0, Mode3(pic, outDir, "jpg", 3, logo, False))
        Dim copies() As String = Directory.GetFiles(Path.Combine(outDir, "photo"), "photo-*.jpg")
        Assert.Equal(3, copies.Length)
        Dim sums = copies.Select(Function(f) Convert.ToBase64String(Security.Cryptography.MD5.Create().ComputeHash(File.ReadAllBytes(f))))
        Assert.Equal(3, sums.Distinct().Count())
        Using copy As New Bitmap(copies(0))
            Assert.Equal(240, copy.Width)
            ' The tiled text is dark: it darkens some pixels of the sky-blue picture's bottom rows.
            Dim dark As Integer = 0
            For x As Integer = 0 To copy.Width - 1
                If copy.GetPixel(x, copy.Height - 5).GetBrightness() < 0.3 Then dark += 1
            Next
            Assert.True(dark > 0)
        End Using
    End Sub

    <Fact>
    Public Sub Mode3WithNoNewFoldWritesOneFileNamedAfterThePicture()
        Dim d As String = NewFolder(), pic As String = MakePicture(d, "photo.jpg", 200, 150, Color.SkyBlue)
        Assert.Equal(0, Mode3(pic, d, "png", 3, "", True))
        Assert.True(File.Exists(Path.Combine(d, "photo.png")))
        Assert.Empty(Directory.GetDirectories(d))
    End Sub
End Class
