Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

Public Class PdfJobsTests
    Implements IDisposable
    ' GardaRa's PDF jobs as a caller without a licence runs them: Aspose.Pdf's SetLicense refuses, so the jobs that set
    ' it with nothing to catch the refusal stop there, and the others run as a trial (half the pages, at most 5 TIFF pages).
    Private Const Lic As String = "Aspose.Total(202304).lic"
    Private ReadOnly Dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "gpdf" & Guid.NewGuid().ToString("N"))).FullName
    Private ReadOnly Four As String = Path.Combine(Dir, "four.pdf")
    Private ReadOnly Sizes As Size() = {New Size(300, 200), New Size(200, 400), New Size(400, 300), New Size(250, 250)}
    Private ReadOnly Colours As Color() = {Color.Red, Color.Lime, Color.Blue, Color.Yellow}

    ' four.pdf: four pages of the sizes above in points, each filled with its colour.
    Public Sub New()
        Using doc As New PdfDocument()
            For i As Integer = 0 To 3
                Dim page As PdfPage = doc.AddPage()
                page.MediaBox = New PdfRectangle(New XPoint(0, 0), New XPoint(Sizes(i).Width, Sizes(i).Height))
                Using gfx As XGraphics = XGraphics.FromPdfPage(page)
                    gfx.DrawRectangle(New XSolidBrush(XColor.FromArgb(Colours(i).ToArgb())), 0, 0, Sizes(i).Width, Sizes(i).Height)
                End Using
            Next
            doc.Save(Four)
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Dir, True)
    End Sub

    ' Each page's media box size and crop box (llx, lly, urx, ury), "" where the page has none.
    Private Shared Function Pages(pdf As String) As String()
        Using doc As PdfDocument = PdfReader.Open(pdf, PdfDocumentOpenMode.Import)
            Return Enumerable.Range(0, doc.PageCount).Select(Function(i) doc.Pages(i)).Select(
                Function(p) p.MediaBox.Width & "x" & p.MediaBox.Height & If(p.HasCropBox, " " & p.CropBox.X1 & "," & p.CropBox.Y1 & "," & p.CropBox.X2 & "," & p.CropBox.Y2, "")).ToArray()
        End Using
    End Function

    Private Sub AssertPicture(file As String, format As Imaging.ImageFormat, page As Integer)
        Using b As New Bitmap(file)
            Assert.Equal(format, b.RawFormat)
            Assert.Equal(Sizes(page), b.Size)
            Dim c As Color = b.GetPixel(b.Width \ 2, b.Height \ 2)
            Assert.True(Math.Abs(CInt(c.R) - Colours(page).R) + Math.Abs(CInt(c.G) - Colours(page).G) + Math.Abs(CInt(c.B) - Colours(page).B) < 12, c.ToString())
        End Using
    End Sub

    ' J1: ConvertImageToPdf sets the licence with nothing to catch its refusal, so it stops before the picture is read.
    <Fact>
    Public Sub ImageToPdfStopsAtTheRefusedLicence()
        Dim png As String = Path.Combine(Dir, "a.png"), out As String = Path.Combine(Dir, "a.pdf")
        Using b As New Bitmap(20, 10)
            b.Save(png, Imaging.ImageFormat.Png)
        End Using
        Assert.Throws(Of InvalidOperationException)(Sub() Call New GardaRa.EvsaRexToolKits().ConvertImageToPdf(png, out, Lic))
        Assert.False(File.Exists(out))
    End Sub

    ' J2: MergePdfsToOnePdf likewise stops at the licence and writes nothing.
    <Fact>
    Public Sub MergeStopsAtTheRefusedLicence()
        Dim out As String = Path.Combine(Dir, "m.pdf")
        Assert.Throws(Of InvalidOperationException)(Sub() Call New GardaRa.EvsaRexToolKits().MergePdfsToOnePdf(Four & vbCrLf & Four, out, Lic))
        Assert.False(File.Exists(out))
    End Sub

    ' J3: SplitPdf writes one PDF a page into the folder, DrawPdfPages copies a range, CropPdf sets the crop boxes
    ' (percent mode, W and H as the upper-right corner) and returns the pages cropped. The trial lets half the pages
    ' and one more through SplitPdf and CropPdf, and caps DrawPdfPages' count (not its pages) at half. A copy that
    ' can't be saved gives 0.
    <Fact>
    Public Sub SplitDrawAndCropPages()
        Dim tk As New GardaRa.EvsaRexToolKits()
        Assert.Equal(3, tk.SplitPdf(Four, Dir, Lic))
        Assert.Equal({"300x200", "200x400", "400x300"}, {1, 2, 3}.SelectMany(Function(i) Pages(Path.Combine(Dir, "four_" & i & ".pdf"))).ToArray())
        Assert.False(File.Exists(Path.Combine(Dir, "four_4.pdf")))

        Assert.Equal(2, tk.DrawPdfPages(Four, Path.Combine(Dir, "draw.pdf"), Lic, StartPage:=2, EndPage:=4))
        Assert.Equal({"200x400", "400x300", "250x250"}, Pages(Path.Combine(Dir, "draw.pdf")))
        Assert.Equal(0, tk.DrawPdfPages(Four, Path.Combine(Dir, "none", "draw.pdf"), Lic))

        Assert.Equal(3, tk.CropPdf(Four, Path.Combine(Dir, "crop.pdf"), Lic, 10, 10, 90, 90))
        Assert.Equal(0, tk.CropPdf(Four, Path.Combine(Dir, "none", "crop.pdf"), Lic, 10, 10, 90, 90))
        Assert.Equal({"300x200 30,20,270,180", "200x400 20,40,180,360", "400x300 40,30,360,270", "250x250"}, Pages(Path.Combine(Dir, "crop.pdf")))
    End Sub

    ' J4: ConvertPdfToImages writes the first half of the pages as pictures of each page's size in points, in the format
    ' SaveExt names; GetPdfPageImage saves one page as JPEG; ConverPdfToTiff writes the pages as a multi-page TIFF, or
    ' gives False when it can't.
    <Fact>
    Public Sub PagesToPictures()
        Dim tk As New GardaRa.EvsaRexToolKits()
        Assert.Equal(2, tk.ConvertPdfToImages(Four, Lic, Dir, "pg", "png", xResolution:=72, yResolution:=72))
        AssertPicture(Path.Combine(Dir, "pg_1.png"), Imaging.ImageFormat.Png, 0)
        AssertPicture(Path.Combine(Dir, "pg_2.png"), Imaging.ImageFormat.Png, 1)
        Assert.False(File.Exists(Path.Combine(Dir, "pg_3.png")))

        tk.GetPdfPageImage(Four, Lic, PageIndex:=3, SaveToImgFile:=Path.Combine(Dir, "p3.jpg"), xResolution:=72, yResolution:=72)
        AssertPicture(Path.Combine(Dir, "p3.jpg"), Imaging.ImageFormat.Jpeg, 2)

        Assert.True(tk.ConverPdfToTiff(Four, Path.Combine(Dir, "all.tif"), Lic, CompressMode:=1))
        Assert.False(tk.ConverPdfToTiff(Four, Path.Combine(Dir, "none", "all.tif"), Lic, CompressMode:=1))
        Using t As New Bitmap(Path.Combine(Dir, "all.tif"))
            Assert.Equal(4, t.GetFrameCount(Imaging.FrameDimension.Page))
        End Using
        ' A copy opened only with its password converts the same when the password is given.
        Dim locked As String = Path.Combine(Dir, "locked.pdf")
        Using doc As PdfDocument = PdfReader.Open(Four, PdfDocumentOpenMode.Modify)
            doc.SecuritySettings.UserPassword = "pw" : doc.SecuritySettings.OwnerPassword = "owner"
            doc.Save(locked)
        End Using
        Assert.True(tk.ConverPdfToTiff(locked, Path.Combine(Dir, "locked.tif"), Lic, CompressMode:=1, Password:="pw"))
        Using t As New Bitmap(Path.Combine(Dir, "locked.tif"))
            Assert.Equal(4, t.GetFrameCount(Imaging.FrameDimension.Page))
        End Using
    End Sub

    ' J5: page count and the chosen page's size in points, and the document loaded for a caller.
    <Fact>
    Public Sub PageCountAndSizes()
        Dim tk As New GardaRa.EvsaRexToolKits()
        Dim w, h, n As Integer
        Assert.Equal(4, tk.GetPDFPages(Four, w, h, 3))
        Assert.Equal(New Size(400, 300), New Size(w, h))
        tk.GetFileWidHeightPages(Four, w, h, 2, n)
        Assert.Equal(New Size(200, 400), New Size(w, h))
        Assert.Equal(4, n)
        Assert.Equal(4, tk.LoadPdfDocument(Four, Lic).Pages.Count)
    End Sub
End Class
