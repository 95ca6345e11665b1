''' <summary>GardaRa's picture jobs (issues 7 and 14), each group run on small pictures made here and read back.</summary>
Public Class ImagingJobsTests
    Implements IDisposable
    ''' <summary>
    ''' Every test instance gets its own folder under the temp path, named with a fresh GUID,
    ''' because xUnit builds a new instance for each Fact. Pictures and outputs of one test
    ''' therefore never collide with another's, and Dispose removes the folder.
    ''' </summary>
    Private ReadOnly Dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "gimg" & Guid.NewGuid().ToString("N"))).FullName
    Private ReadOnly Tk As New GardaRa.EvsaRexToolKits()
    ''' <summary>
    ''' BackBlue is an opaque dark blue unlike any quadrant colour. A pixel the job left untouched
    ''' can therefore be told apart from one copied out of the quadrant picture.
    ''' </summary>
    Private Shared ReadOnly Yellow As Color = Color.FromArgb(255, 255, 0), BackBlue As Color = Color.FromArgb(20, 20, 220)

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete also removes the sub-folders "m" and "s" that the zone and slice
        ' jobs create inside Dir.
        Directory.Delete(Dir, True)
    End Sub

    ''' <summary>A 24-bit picture of one colour, or (Nothing) 60×40 in quadrants red, lime / blue, yellow.</summary>
    Private Function Pic(name As String, Optional w As Integer = 60, Optional h As Integer = 40, Optional c As Color? = Nothing) As String
        Dim f As String = Path.Combine(Dir, name)
        Using b As New Bitmap(w, h, Imaging.PixelFormat.Format24bppRgb), g As Graphics = Graphics.FromImage(b)
            If c.HasValue Then
                g.Clear(c.Value)
            Else
                ' The quadrant layout is fixed at 30×20 cells. Red covers x 0..29, y 0..19; lime
                ' covers x 30..59, y 0..19; blue and yellow fill the same columns in y 20..39.
                ' Every coordinate check below is traced against these cells.
                g.FillRectangle(Brushes.Red, 0, 0, 30, 20) : g.FillRectangle(Brushes.Lime, 30, 0, 30, 20)
                g.FillRectangle(Brushes.Blue, 0, 20, 30, 20) : g.FillRectangle(Brushes.Yellow, 30, 20, 30, 20)
            End If
            ' The save format comes from the name's ending: ".bmp" or ".jpg", and PNG otherwise.
            ' Because the bitmap is 24-bit, any transparency found later was made by the job.
            b.Save(f, If(name.EndsWith(".bmp"), Imaging.ImageFormat.Bmp, If(name.EndsWith(".jpg"), Imaging.ImageFormat.Jpeg, Imaging.ImageFormat.Png)))
        End Using
        Return f
    End Function

    ''' <summary>
    ''' Out only joins a name onto Dir. It is used for outputs, and also to find a picture Pic
    ''' already wrote, as on the RoundConnerCropImage line.
    ''' </summary>
    Private Function Out(name As String) As String
        Return Path.Combine(Dir, name)
    End Function

    ''' <summary>The picture, read without holding its file.</summary>
    Private Shared Function Read(f As String) As Bitmap
        ' The bytes are copied into a MemoryStream that is left open, since a Bitmap made from a
        ' stream needs it for its lifetime. The file itself stays unlocked, so Dispose can delete
        ' it.
        Return New Bitmap(New MemoryStream(File.ReadAllBytes(f)))
    End Function

    Private Shared Sub AssertColor(expected As Color, actual As Color)
        ' ToArgb compares the packed A, R, G and B values. Color equality would treat a named
        ' colour such as Color.Red as different from FromArgb(255, 0, 0).
        Assert.Equal(expected.ToArgb(), actual.ToArgb())
    End Sub

    ' Circle and rounded cut-outs: the cut is the rectangle's pixels, transparent outside its shape.
    <Fact>
    Public Sub ShapeCutOutsKeepTheRectangleInsideTheShape()
        ' The region 10,5,40,30 covers source x 10..49 and y 5..34. Cut pixel (5,15) is source
        ' (15,20), in blue; (20,15) is source (30,20), in yellow; (20,2) is source (30,7), in
        ' lime. The corner (0,0) lies outside both shapes.
        Tk.CircleOvalCropImage(Pic("q.bmp"), 10, 5, 40, 30, 0, "none.lic", Out("oval.png"))
        Tk.RoundDrawPicZone(Pic("q.png"), 10, 5, 40, 30, 12, Out("round.png"))
        Tk.RoundConnerCropImage(Out("q.png"), 10, 5, 40, 30, "none.lic", Out("corner.png"), Radius:=12)
        For Each cut As String In {"oval.png", "round.png"}
            Using b As Bitmap = Read(Out(cut))
                Assert.Equal(New Size(40, 30), b.Size)
                Assert.Equal(0, b.GetPixel(0, 0).A)
                AssertColor(Color.Blue, b.GetPixel(5, 15))
                AssertColor(Yellow, b.GetPixel(20, 15))
                AssertColor(Color.Lime, b.GetPixel(20, 2))
            End Using
        Next
        ' A circle from a region taller than wide takes the width as its diameter.
        Tk.CircleOvalCropImage(Pic("q.bmp"), 10, 0, 30, 40, 0, "none.lic", Out("circle.png"), IsCircle:=True)
        Using b As Bitmap = Read(Out("circle.png"))
            ' With a diameter of 30, the point (15,15) is the circle's centre, while (15,35) is 20
            ' below it, beyond the radius of 15.
            Assert.Equal(255, b.GetPixel(15, 15).A)
            Assert.Equal(0, b.GetPixel(15, 35).A)
        End Using
        ' Unlike the other cuts, corner.png is checked in source coordinates. (20,15) is in the
        ' red cell, (10,5) is the rectangle's own corner rounded off by radius 12, and (55,20)
        ' lies right of x 49.
        Using b As Bitmap = Read(Out("corner.png"))
            Assert.Equal(0, b.GetPixel(10, 5).A)
            AssertColor(Color.Red, b.GetPixel(20, 15))
            Assert.Equal(0, b.GetPixel(55, 20).A)
        End Using
    End Sub

    ' Opacity, colour mask layers, solid blocks and the text hole.
    <Fact>
    Public Sub OpacityAndMaskLayersCoverWhatTheyAreAskedTo()
        Dim img As Aspose.Imaging.Image = Tk.LoadAsposeImage(Pic("q.png"), "none.lic")
        Tk.SetImageOpacityByAspose("", "none.lic", 0.5F, img, Out("half.png"))
        Using b As Bitmap = Read(Out("half.png"))
            ' Opacity 0.5 of 255 is 127.5, so the alpha may round either way. The range 126..129
            ' allows for that.
            Assert.InRange(b.GetPixel(59, 39).A, 126, 129)
        End Using
        Dim back As Aspose.Imaging.Image = Tk.LoadAsposeImage(Pic("bl.png", c:=BackBlue), "none.lic")
        ' The rectangle 10,5,20,10 spans x 10..29 and y 5..14. (25,12) is inside it, and (9,4) is
        ' the pixel just above and to the left of it.
        Tk.AddPureMaskLayerTomageWithOpacity("", "none.lic", 10, 5, 20, 10, 255, 255, 0, 255, back, False, Out("mask.png"))
        Using b As Bitmap = Read(Out("mask.png"))
            AssertColor(Yellow, b.GetPixel(25, 12))
            AssertColor(BackBlue, b.GetPixel(9, 4))
        End Using
        Tk.CreatePureColorBlockImage(40, 30, 200, 10, 20, ShapeType:=1, SaveToFile:=Out("block.png"))
        Using b As Bitmap = Read(Out("block.png"))
            ' With ShapeType 1 the block is expected to be transparent at (35,15), near its right
            ' edge, yet filled at (15,15).
            Assert.Equal(0, b.GetPixel(35, 15).A)
            AssertColor(Color.FromArgb(200, 10, 20), b.GetPixel(15, 15))
        End Using
        Dim green As Color = Color.FromArgb(30, 160, 60), holes As Integer
        Tk.CreateMaskTextCutOutImageByAspose(Pic("g.png", 200, 80, green), "none.lic", "HI", "DejaVu Sans", 20, 20, 10, 100, SaveToFile:=Out("text.png"))
        Using b As Bitmap = Read(Out("text.png"))
            AssertColor(Color.White, b.GetPixel(2, 2))
            ' All 200×80 = 16000 pixels are scanned. Only pixels that kept the exact source green
            ' count as hole, since (2,2) shows the area around the text turned white.
            For x As Integer = 0 To 199
                For y As Integer = 0 To 79
                    If b.GetPixel(x, y).ToArgb() = green.ToArgb() Then holes += 1
                Next
            Next
        End Using
        ' Text scaled to 100 px across leaves a hole of well over a thousand pixels.
        Assert.InRange(holes, 1000, 8000)
    End Sub

    ' Brightness, contrast and gamma on a loaded picture, saved.
    <Fact>
    Public Sub GammaAdjustmentSavesTheBrightenedPicture()
        Dim img As Aspose.Imaging.Image = Tk.LoadAsposeImage(Pic("p.png", c:=Color.FromArgb(100, 60, 128)), "none.lic"), dest As Aspose.Imaging.Image = Nothing
        Tk.GaossianBlurByAspoe("", "none.lic", dest, BackImg:=img, SavePath:=Out("gamma.png"))
        Using b As Bitmap = Read(Out("gamma.png"))
            Dim c As Color = b.GetPixel(30, 20)
            ' The source is (100,60,128), so each bound requires a rise of at least 50 in R, G and
            ' B.
            Assert.True(c.R > 150 AndAlso c.G > 110 AndAlso c.B > 200, c.ToString())
        End Using
    End Sub

    ' Cuts: a zone, a zoomed translucent zone, many zones, slices, a rotated cut, a crop scaled back.
    <Fact>
    Public Sub CropsAndZonesCutFromTheWholePicture()
        Dim q As String = Pic("q.png")
        Dim cut As Boolean
        Tk.DrawPicZone(q, 10, 5, 40, 30, Savepath:=Out("zone.png"), Suc:=cut)
        Assert.True(cut)
        Using b As Bitmap = Read(Out("zone.png"))
            ' Zone pixel (39,29) is source (49,34), the last pixel of the region, which lies in
            ' yellow.
            AssertColor(Yellow, b.GetPixel(39, 29))
        End Using
        Tk.PngDrawZone(q, Out("pz.png"), 10, 5, 40, 30, ZoomNewW:=20, ZoomNewH:=15, Opacity:=128)
        Using b As Bitmap = Read(Out("pz.png"))
            Assert.Equal(New Size(20, 15), b.Size)
            Assert.InRange(b.GetPixel(19, 14).A, 126, 129)
        End Using
        ' The zones are split on vbCr, and the trailing separator must not add a third zone. m_2
        ' is expected to begin at yellow's corner (30,20), which is half of 60 and half of 40.
        Assert.Equal(2, Tk.MulDrawPicZone(q, Dir, "m", "png", "0,0,50,50" & vbCr & "50,50,50,50" & vbCr))
        Using b As Bitmap = Read(Path.Combine(Dir, "m", "m_2.png"))
            AssertColor(Yellow, b.GetPixel(0, 0))
        End Using
        ' Row heights 10+30 make 40 and column widths 15+25+20 make 60, giving 2×3 = 6 slices.
        ' Read right to left, s_4 is row 2's last column: x 40..59, y 10..39, size 20×30, and its
        ' (0,0) is source (40,10), in lime.
        Assert.Equal(6, Tk.SplitImageToSlices(q, Dir, "s", "png", 0, 0, NonSplitRowsParams:="10,30", NonSplitColsParams:="15,25,20", OrderFromRihgtToLeft:=True))
        Using b As Bitmap = Read(Path.Combine(Dir, "s", "s_4.png"))
            Assert.Equal(New Size(20, 30), b.Size)
            AssertColor(Color.Lime, b.GetPixel(0, 0))
        End Using
        Tk.RotateImageForCrop(q, Out("rot.png"), 0, 0, 30, 20, 90)
        Using b As Bitmap = Read(Out("rot.png"))
            ' The 30×20 region comes out 20×30, and its middle is expected blue. The cut is
            ' therefore not just the red cell of the unturned picture.
            Assert.Equal(New Size(20, 30), b.Size)
            AssertColor(Color.Blue, b.GetPixel(10, 15))
        End Using
        Tk.RotateImageForCrop(q, Out("rot2.png"), 0, 0, 30, 20, 89.5F)   ' an angle between whole degrees
        Using b As Bitmap = Read(Out("rot2.png"))
            AssertColor(Color.Blue, b.GetPixel(b.Width \ 2, b.Height \ 2))
        End Using
        Tk.CropImage(q, 20, 10, 30, 20, SaveToFile:=Out("crop.png"), ResizedToOriginalWH:=True, DisposeImg:=False)
        Using b As Bitmap = Read(Out("crop.png"))
            ' The crop 20,10,30,20 is scaled back to 60×40, a factor of 2. Output (30,30) maps to
            ' crop (15,15), which is source (35,25), in yellow.
            Assert.Equal(New Size(60, 40), b.Size)
            AssertColor(Yellow, b.GetPixel(30, 30))
        End Using
    End Sub

    ' Zoom, opacity and overlays, a 24-bit overlay blended with the picture under it.
    <Fact>
    Public Sub ZoomAndOverlaysBlendWithWhatIsUnder()
        Dim q As String = Pic("q.png"), bl As String = Pic("bl.png", c:=BackBlue)
        Tk.ZoomImg(q, 30, 20, Opacity:=128, SavePath:=Out("zoom.png"))
        Using b As Bitmap = Read(Out("zoom.png"))
            Assert.Equal(New Size(30, 20), b.Size)
            Assert.InRange(b.GetPixel(29, 19).A, 126, 129)
        End Using
        Tk.KeepAspectZoomAndOverlay(q, Pic("cv.png", 40, 40, Color.White), 40, 40, Out("aspect.png"))
        Using b As Bitmap = Read(Out("aspect.png"))
            ' Scaling 60×40 by 40/60 gives 40×27, which leaves rows of white. The white at (20,5)
            ' expects some of them above the picture, and (35,30) maps back into the yellow cell.
            AssertColor(Color.White, b.GetPixel(20, 5))
            AssertColor(Yellow, b.GetPixel(35, 30))
        End Using
        Tk.SetOpacity(q, Opacity:=64, SavePath:=Out("op.png"))
        Using b As Bitmap = Read(Out("op.png"))
            Assert.InRange(b.GetPixel(0, 0).A, 62, 66)
        End Using
        Tk.OverlayPicsByOpacity(bl, Pic("pf.png", 20, 10, Color.FromArgb(100, 60, 128)), 10, 10, 20, 10, 0, 0, 20, 10, Opacity:=0.5F, Savepath:=Out("over.png"))
        Using b As Bitmap = Read(Out("over.png"))
            AssertColor(BackBlue, b.GetPixel(0, 0))
            ' Half of each channel gives the expected value: (100+20)/2 = 60, (60+20)/2 = 40 and
            ' (128+220)/2 = 174. Pixel (0,0) lies outside the 10,10,20,10 area and stays BackBlue.
            AssertColor(Color.FromArgb(60, 40, 174), b.GetPixel(15, 15))
        End Using
        ' MulImageOps lays the picture over itself at half opacity: at its own size, then zoomed into 20×20.
        Tk.MulImageOps(bl, Out("ops.png"), False, True, Overlay:=True, OverLayW:=20, OverLayH:=20, ZoomForFirst:=False, ForOpacity:=0.5F)
        Tk.MulImageOps(q, Out("opsz.png"), False, True, Overlay:=True, OverLayW:=20, OverLayH:=20, ForOpacity:=0.5F)
        Using b As Bitmap = Read(Out("ops.png")), z As Bitmap = Read(Out("opsz.png"))
            AssertColor(BackBlue, b.GetPixel(15, 15))
            ' A uniform picture over itself stays BackBlue. In opsz, (15,5) holds the red cell
            ' (255,0,0) under the 20×20 copy's lime, and halving 255 gives about 128 for both R
            ' and G.
            Assert.InRange(z.GetPixel(15, 5).G, 120, 135)
            Assert.InRange(z.GetPixel(15, 5).R, 120, 135)
        End Using
    End Sub

    ' Per-pixel blends, joins side by side and collages.
    <Fact>
    Public Sub BlendsAndBindsPlaceEachPicture()
        Dim q As String = Pic("q.png"), bl As String = Pic("bl.png", c:=BackBlue)
        Tk.ImagesBlend(bl, q, 10, 10, 20, 10, 0, 0, 60, 40, 0, SavePath:=Out("copy.png"))
        Using b As Bitmap = Read(Out("copy.png"))
            ' The whole 60×40 picture is squeezed into 20×10 at (10,10). (10,10) is source (0,0),
            ' in red, and (29,19) is the source's last pixel, in yellow. (30,10) and (10,20) are
            ' the first pixels past the area.
            AssertColor(Color.Red, b.GetPixel(10, 10))
            AssertColor(Yellow, b.GetPixel(29, 19))
            AssertColor(BackBlue, b.GetPixel(30, 10))
            AssertColor(BackBlue, b.GetPixel(10, 20))
        End Using
        Tk.ImagesBlend(bl, Pic("gray.png", 20, 10, Color.FromArgb(128, 128, 128)), 10, 10, 20, 10, 0, 0, 20, 10, 2, SavePath:=Out("mul.png"))
        Using b As Bitmap = Read(Out("mul.png"))
            ' Mode 2 is checked as a multiply. 20×128/255 ≈ 10 and 220×128/255 ≈ 110.
            AssertColor(Color.FromArgb(10, 10, 110), b.GetPixel(15, 15))
        End Using
        Dim pf As String = Pic("pf.png", 20, 10, Color.FromArgb(100, 60, 128))
        Tk.BindImages(q, pf, 3, 10, 200, 30, 255, 250, 0, 0, Nothing, UpDown:=False, SavePath:=Out("bind.png"))
        Using b As Bitmap = Read(Out("bind.png"))
            ' The width is 60+20 plus a border of 3 on each side, giving 86. The height is the
            ' taller 40 plus 6, giving 46.
            Assert.Equal(New Size(86, 46), b.Size)
            AssertColor(Color.FromArgb(250, 0, 0), b.GetPixel(0, 0))
            AssertColor(Color.FromArgb(10, 200, 30), b.GetPixel(1, 1))
            AssertColor(Color.FromArgb(100, 60, 128), b.GetPixel(70, 20))
        End Using
        Tk.ImagesPaireCouple(Pic("cv.png", 10, 10, Color.White), q, pf, SaveFile:=Out("pair.png"), HorizoneAps:=True)
        Using b As Bitmap = Read(Out("pair.png"))
            ' The two pictures are set side by side, 60+20 = 80 wide, and keep the taller 40.
            Assert.Equal(New Size(80, 40), b.Size)
            AssertColor(Color.FromArgb(100, 60, 128), b.GetPixel(70, 20))
        End Using
        Tk.CoupleImages(Out("cv.png"), q & vbCrLf & pf, 100, 60, 1, 2, SaveToFile:=Out("collage.png"))
        Using b As Bitmap = Read(Out("collage.png"))
            ' With no border, the 100-wide canvas splits into two cells 50 wide. (40,40) lies in
            ' q's cell and (75,30) in pf's.
            AssertColor(Yellow, b.GetPixel(40, 40))
            AssertColor(Color.FromArgb(100, 60, 128), b.GetPixel(75, 30))
        End Using
        ' A border of 10 is kept round the grid on every side: cells 40 wide start at 10 and 50.
        Tk.CoupleImages(Out("cv.png"), q & vbCrLf & pf, 100, 60, 1, 2, BoarderWidth:=10, SaveToFile:=Out("framed.png"))
        Using b As Bitmap = Read(Out("framed.png"))
            ' (5,20) lies in the 10-pixel border, so the white canvas shows there.
            AssertColor(Color.White, b.GetPixel(5, 20))
            AssertColor(Color.FromArgb(100, 60, 128), b.GetPixel(75, 30))
        End Using
    End Sub
End Class
