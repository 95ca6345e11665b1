Public Class PsdJobsTests
    ' Both PSD jobs set the Aspose.PSD licence first, with nothing to catch its refusal: no licence can be had, so each call
    ' stops there and writes nothing, though its pictures are there to be read.
    Private Shared Function Picture(argb As Color) As String
        Dim f As String = Path.GetTempFileName() & ".png"
        Using b As New Bitmap(20, 20)
            Using g As Graphics = Graphics.FromImage(b)
                g.Clear(argb)
            End Using
            b.Save(f, Imaging.ImageFormat.Png)
        End Using
        Return f
    End Function

    <Fact>
    Public Sub BlendingStopsAtTheRefusedLicence()
        Dim red As String = Picture(Color.Red), blue As String = Picture(Color.FromArgb(128, Color.Blue))
        Dim out As String = Path.GetTempFileName() & ".png"
        Assert.Throws(Of InvalidOperationException)(
            Sub() Call New GardaRa.EvsaRexToolKits().AsposePSDImagesBlending(red, blue, out, Path.GetTempPath(), "Aspose.Total(202304).lic", "multiply", 5, 5, True, 128))
        Assert.False(File.Exists(out))
        File.Delete(red) : File.Delete(blue)
    End Sub

    <Fact>
    Public Sub BitDepthConversionStopsAtTheRefusedLicence()
        Dim red As String = Picture(Color.Red)
        Dim out As String = Path.GetTempFileName() & ".bmp"
        Assert.Throws(Of InvalidOperationException)(
            Sub() Call New GardaRa.EvsaRexToolKits().ConverToBitByAsposePSDAndImage(red, out, "Aspose.Total(202304).lic", 8))
        Assert.False(File.Exists(out))
        File.Delete(red)
    End Sub
End Class
