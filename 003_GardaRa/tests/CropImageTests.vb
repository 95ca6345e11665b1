''' <summary>
''' Checks CropImage on a known picture: a 40×30 blue bitmap with a red 20×10 block at (10, 5) is
''' saved as PNG and cut at exactly that rectangle into a second file. A 20×10 result that is red at
''' (0, 0) and (19, 9) shows the cut was neither shifted nor resized.
''' </summary>
Public Class CropImageTests
    ' CropImage cuts the rectangle, saves it through SaveImageToFile and goes on using the crop after the save.
    <Fact>
    Public Sub SavesTheCutRectangle()
        Dim src As String = Path.GetTempFileName() & ".png", dst As String = Path.GetTempFileName() & ".png"
        Using b As New Bitmap(40, 30)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(Color.Blue)
                g.FillRectangle(Brushes.Red, 10, 5, 20, 10)
            End Using
            b.Save(src, Imaging.ImageFormat.Png)
        End Using
        Call New GardaRa.EvsaRexToolKits().CropImage(src, 10, 5, 20, 10, SaveToFile:=dst)
        Using c As New Bitmap(dst)
            Assert.Equal(New Size(20, 10), c.Size)
            Assert.Equal(Color.Red.ToArgb(), c.GetPixel(0, 0).ToArgb())
            Assert.Equal(Color.Red.ToArgb(), c.GetPixel(19, 9).ToArgb())
        End Using
        File.Delete(src) : File.Delete(dst)
    End Sub
End Class
