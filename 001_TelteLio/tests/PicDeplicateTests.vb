Public Class PicDeplicateTests
    Private Shared Function MakePicture(folder As String) As String
        Dim file As String = Path.Combine(folder, "photo.jpg")
        Using b As New Bitmap(240, 180), g As Graphics = Graphics.FromImage(b)
            g.Clear(Color.SkyBlue)
            g.FillEllipse(Brushes.DarkGreen, 40, 30, 120, 100)
            b.Save(file, Imaging.ImageFormat.Jpeg)
        End Using
        Return file
    End Function

    <Fact>
    Public Sub Mode3WritesTheCopiesInAFolderNamedAfterThePicture()
        Dim d As String = NewFolder(), pic As String = MakePicture(d), outDir As String = Path.Combine(d, "out")
        Directory.CreateDirectory(outDir)
        Assert.Equal(0, Run("3", pic, outDir, ".jpg", "3", "1", "0", "0", "Sample", "DejaVu Sans", "20", "160", "1", "", "0", "0", "90", "True", "30", "0"))
        Dim copies() As String = Directory.GetFiles(Path.Combine(outDir, "photo"))
        Assert.Equal(3, copies.Length)
        For Each f As String In copies
            Using b As New Bitmap(f)
                Assert.True(b.Width > 0)
            End Using
        Next
    End Sub
End Class
