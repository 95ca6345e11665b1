' Crops the frames of animated GIFs and the pages of multi-page TIFFs, converts PDF page ranges to
' TIFF, splits PDFs into one-page files, clips an image to a rounded rectangle and makes images
' translucent. The GIF and TIFF paths share one pattern: each frame is written to a numbered file
' in a work folder under AppPath, frames in the chosen range are cut by DrawPicZone, and the
' folder is then handed to CreateGif or CreateTiff to assemble the output. Progress goes to
' ProgInfos, with Application.DoEvents between frames. A save failing with error 61 goes to
' ShowDiskFullReport and is retried until the user stops or NoTip is set.
Imports System.Drawing.Bitmap
Imports System.Runtime.InteropServices
Imports System.IO
Imports ThoughtWorks.QRCode.Codec
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports Gif.Components
Imports System.Security.Cryptography
Imports System.Web


Partial Public Class EvsaRexToolKits

    ''' <summary>
    ''' Splits a packed colour number with red in the lowest byte, for example 33023 (hex 0080FF)
    ''' gives Red 255, Green 128 and Blue 0.
    ''' </summary>
    Private Sub GetRGB(ColorValue As Int64, ByRef Red As Integer, ByRef Green As Integer, ByRef Blue As Integer)
        Red = ColorValue Mod 256
        Green = (ColorValue \ 256) Mod 256
        Blue = (ColorValue \ 256 \ 256) Mod 256
    End Sub

    ''' <summary>
    ''' Returns -1 when StartPage is out of range once EndPage is clamped; on every other path the
    ''' function ends without Return, so its result is 0.
    ''' </summary>
    Public Function CropGif(GifFile As String, SaveGifFile As String, BackCanvas As String, x As Single, y As Single, CutW As Single, CutH As Single, _
                   Optional ByVal PercentCutMode As Boolean = True, Optional Repeat As Integer = 0, Optional Delay As Integer = 500, Optional StartPage As Integer = 1, Optional EndPage As Integer = 0, Optional ByVal CutpagesRange As String = "", Optional ByVal IsVLD As Boolean = False,
                   Optional ByRef NoTip As Boolean = False, Optional ByVal ToGray As Boolean = False, Optional ByVal TransRed As Integer = -1, Optional ByVal TransGreen As Integer = -1, Optional ByVal TransBlue As Integer = -1,
                     Optional OverWrite As Boolean = False, Optional ByVal Suc As Boolean = False, Optional ByVal DisposeImageObj As Boolean = False) As Integer
        Suc = False
        Dim i, frameCount As Integer
        ' AppPath is filled once from the executable's folder and is then the root of the Gifs and
        ' TifPages work folders for every later call.
        If AppPath = "" Then
            AppPath = IO.Path.GetDirectoryName(Application.ExecutablePath)
        End If
        ' From here every failing statement is skipped and execution goes on at the next line.
        ' The folder is emptied first, so frames left by an earlier, longer GIF don't join this one.
        On Error Resume Next
        IO.Directory.Delete(AppPath & "/Gifs", True)
        IO.Directory.CreateDirectory(AppPath & "/Gifs")
        Dim img = New Bitmap(GifFile)
        ' The first listed frame dimension is used for both the frame count and frame selection
        ' below.
        Dim frameDim As New System.Drawing.Imaging.FrameDimension(img.FrameDimensionsList(0))
        Dim w, h As Integer
        frameCount = img.GetFrameCount(frameDim)
        Dim HastransColor As Boolean = (TransRed >= 0) And (TransGreen >= 0) And (TransBlue >= 0)


        ' EndPage of 0, or one past the end, means the last frame: a 10-frame GIF with EndPage 0
        ' gets EndPage 10.
        If EndPage <= 0 Or EndPage > frameCount Then EndPage = frameCount
        If StartPage < 1 Or StartPage > frameCount Or StartPage > EndPage Then
            img.Dispose()
            img = Nothing
            Return -1
        End If
        Dim cropRange As Boolean = CutpagesRange <> ""
        ' Splitting an empty string gives one empty element, which is why UpperOne is forced to -1
        ' when no range is given, so the range loop never runs.
        Dim pageRange() As String = CutpagesRange.Split(",")
        Dim UpperOne As Integer = pageRange.GetUpperBound(0)
        If cropRange = False Then UpperOne = -1

        Dim cutImg As Bitmap
        Dim canvas As System.Drawing.Bitmap = CType(System.Drawing.Image.FromFile(BackCanvas), System.Drawing.Bitmap)
        For i = 0 To frameCount - 1
            img.SelectActiveFrame(frameDim, i)
            ' New Bitmap copies only the active frame into its own bitmap, so the crop below works
            ' on that copy and leaves the source frame untouched.
            cutImg = New Bitmap(img)
            ' Frames in StartPage..EndPage, or in CutpagesRange ("2-4,6", one-based), are cut; the others stay whole.
            Dim bCut As Boolean = Not cropRange And i >= StartPage - 1 And i <= EndPage - 1
            For j As Integer = 0 To UpperOne
                Dim pages() As String = pageRange(j).Split("-")
                ' A single page such as "6" splits into one element, so pages(0) and pages(Length
                ' - 1) are both 6; "2-4" matches zero-based frames 1 to 3. The string parts are
                ' converted to numbers implicitly.
                If i >= pages(0) - 1 And i <= pages(pages.Length - 1) - 1 Then bCut = True
            Next
            If bCut Then
                ' In percent mode the values are percentages of the frame, as in CropTiff.
                Dim kx As Single = If(PercentCutMode, cutImg.Width / 100, 1), ky As Single = If(PercentCutMode, cutImg.Height / 100, 1)
                ' For a frame 400 pixels wide and x = 10 in percent mode, the cut starts at 10 * 4
                ' = 40 pixels.
                cutImg = DrawPicZone("", x * kx, y * ky, CutW * kx, CutH * ky, 98, cutImg)
            End If
            On Error Resume Next
            ' w and h end as the largest frame width and height, which CreateGif gets as the
            ' output size.
            If w < img.Width Then w = img.Width

            On Error Resume Next
            If h < img.Height Then h = img.Height
            ' Frame files are named by zero-based index of one width, from 00000.bmp upward, so name order is frame order.
            cutImg.Save(AppPath & "/Gifs/" & Format(i, "00000") & ".bmp")
            If ToGray Then
                ' With ToGray, BmpToJpg rewrites the saved frame at the same path, so CreateGif
                ' reads the converted file.
                BmpToJpg(AppPath & "/Gifs/" & Format(i, "00000") & ".bmp", AppPath & "/Gifs/" & Format(i, "00000") & ".bmp", 98, True)
            End If
            cutImg.Dispose()
            cutImg = Nothing
            Application.DoEvents()
            ProgInfos = "Gif帧处理中..." & i & "/" & frameCount
        Next

        img.Dispose()
        img = Nothing

        ' AGE is the class-level encoder that CreateGif adds the frames to, so it has to exist and
        ' be started before that call.
        AGE = New AnimatedGifEncoder()
        On Error Resume Next
        ' Color.FromArgb throws for a channel of -1; under Resume Next that failure is skipped,
        ' and the transparent colour is only set when TransRed is 0 or more.
        Dim SetTransparent As System.Drawing.Color = System.Drawing.Color.FromArgb(255, TransRed, TransGreen, TransBlue)
        If TransRed >= 0 Then
            AGE.SetTransparent(SetTransparent)
        End If

        ' Start opens SaveGifFile; quality, delay and repeat are set before any frame is added,
        ' since they apply to the frames written after them.
        AGE.Start(SaveGifFile)
        AGE.SetQuality(98)
        AGE.SetDelay(Delay)
        AGE.SetRepeat(Repeat)


        ' AddI 1: CreateGif adds the frames to this encoder, started above with the transparent colour, instead of
        ' starting the file a second time.
        CreateGif(AGE, SaveGifFile, BackCanvas, Repeat, Delay, "", "", AppPath & "/Gifs", "*", Nothing, 1, IsVLD, True, NoTip, False, w, h, Nothing, OverWrite, Suc, True)


        ' Finish completes and closes the GIF file; AGE is cleared so no later call adds frames to
        ' a finished file.
        AGE.Finish()
        AGE = Nothing
        On Error Resume Next
        ' Without the recursive flag, Delete only removes an empty folder; otherwise the failure
        ' is skipped and the frame files stay until the next call empties the folder at its start.
        IO.Directory.Delete(AppPath & "/Gifs")
        Suc = True
    End Function
    '对tiff多页文件进行裁剪粘贴
    Public Function CropTiff(TiffFile As String, SaveTiffFile As String, CanvasFile As String, x As Single, y As Single, CutW As Single, CutH As Single, _
                        Optional ByVal IsVLD As Boolean = False, Optional CompressMode As Integer = 1, Optional ByRef NoTip As Boolean = False,
                        Optional ByVal PercentCutMode As Boolean = True, Optional StartPage As Integer = 1, Optional EndPage As Integer = 0,
                      Optional ByVal ToGray As Boolean = False, Optional ByVal CropPagesRange As String = "", Optional JpegQuality As Integer = 98,
                      Optional ByRef Suc As Boolean = False, Optional ByVal OverWr As Boolean = False, Optional ByVal DisposeImageObj As Boolean = False, Optional ByVal Opacity As Integer = 255,
                            Optional ByVal CompressModeValue As String = "0-None,1-LZW,2-CT3,3-CT4,4-RLE") As Integer
        ' Every page is first saved as a JPEG in TifPages, then the chosen pages are cut, each
        ' page is centred on a canvas as large as the largest page and saved back over its JPEG,
        ' and CreateTiff builds SaveTiffFile from the folder. Returns Used, or -1 when StartPage
        ' is out of range.
        On Error Resume Next
        Dim w, h, A As Integer

        ' tiffImg is read only for its size and page count; the frames are taken from the
        ' in-memory copy below, and tiffImg is disposed at the end.
        Dim tiffImg As System.Drawing.Image = System.Drawing.Image.FromFile(TiffFile)
        w = tiffImg.Width
        h = tiffImg.Height
        A = tiffImg.GetFrameCount(FrameDimension.Page)
        If EndPage <= 0 Or EndPage > A Then EndPage = A
        If StartPage < 1 Or StartPage > A Or StartPage > EndPage Then
            tiffImg.Dispose()
            tiffImg = Nothing
            Return -1
        End If

        On Error Resume Next
        Dim Used As Integer

        Dim Bits() As Byte = File.ReadAllBytes(TiffFile)
        Dim tifsImage As Bitmap = System.Drawing.Image.FromStream(New MemoryStream(Bits))
        Dim objDimension As New FrameDimension(tifsImage.FrameDimensionsList(0))
        Dim PageImg As System.Drawing.Image = Nothing


        Dim ImgToX, ImgToY, ImgToW, ImgToH As Integer
        ' ImgPages is zero-based, while the page files in TifPages are named from 00001, one width so name order is page order.
        Dim ImgPages(A - 1) As System.Drawing.Image
        If AppPath = "" Then AppPath = IO.Path.GetDirectoryName(Application.ExecutablePath)
        On Error Resume Next
        IO.Directory.Delete(AppPath & "/TifPages/", True)
        On Error Resume Next
        IO.Directory.CreateDirectory(AppPath & "/TifPages/")

        Dim tmax_Width, tmax_Height As Integer
        For i As Integer = 0 To A - 1
            tifsImage.SelectActiveFrame(objDimension, i)
            ' Each page is drawn onto its own new bitmap, so pages stay valid after the shared
            ' multi-frame source moves to another frame.
            Dim bmptemp As New Bitmap(tifsImage.Width, tifsImage.Height)
            Dim grTemp As Graphics = Graphics.FromImage(bmptemp)

            grTemp.DrawImage(tifsImage, New Rectangle(0, 0, tifsImage.Width, tifsImage.Height))


            ImgPages(i) = bmptemp

            If tmax_Width < bmptemp.Width Then tmax_Width = bmptemp.Width
            If tmax_Height < bmptemp.Height Then tmax_Height = bmptemp.Height
            ' This first pass saves every page, so pages that are not cut still reach CreateTiff.
            SaveImageToFile(ImgPages(i), AppPath & "/TifPages/" & Format(i + 1, "00000") & ".jpg", JpegQuality, NoTip, ToGray, Suc, True, False)
            ProgInfos = i + 1 & "/" & A
            Application.DoEvents()
        Next
        On Error Resume Next
        ' CanvasFile is either an image path or a packed colour number; for a number, FromFile
        ' fails and is skipped, and GetRGB turns it into a colour, so "255" gives a pure red
        ' canvas.
        Dim FillCanvasImg As Bitmap = System.Drawing.Image.FromFile(CanvasFile)
        If IsNumeric(CanvasFile) Then
            Dim R, G, B As Integer
            GetRGB(CanvasFile, R, G, B)
            FillCanvasImg = CreatePureColorBlockImage(tmax_Width, tmax_Height, R, G, B, Nothing, 0, 0, 0, True, 255, "", 1, 80, True, "0-矩形，1-圆形，2-椭圆形")
        End If
        ' The canvas is resized to the largest page size, so the centring offsets below are never
        ' negative.
        FillCanvasImg = ZoomImg("", tmax_Width, tmax_Height, 1, 255, FillCanvasImg, "", True, 80, ToGray, Suc, True, False)
        ' A clean copy of the canvas is kept because each page is drawn onto FillCanvasImg, which
        ' is replaced by a fresh clone after every page.
        Dim rsize_FillCanvasImg As System.Drawing.Image = FillCanvasImg.Clone
        If AppPath = "" Then AppPath = IO.Path.GetDirectoryName(Application.ExecutablePath)
        Dim cropRange As Boolean = CropPagesRange <> ""
        Dim pageRange() As String = CropPagesRange.Split(",")
        Dim UpperOne As Integer = pageRange.GetUpperBound(0)
        If cropRange = False Then UpperOne = -1
        For i As Long = 0 To A - 1
            Dim bCut As Boolean
            If cropRange Then
                bCut = False
                For j As Integer = 0 To UpperOne
                    Dim pages() As String = pageRange(j).Split("-")
                    Dim p1 As Integer = pages(0)
                    On Error Resume Next
                    ' For a single page such as "5" there is no pages(1); the index error is
                    ' skipped and Err.Number makes p2 equal p1.
                    Dim p2 As Integer = pages(1)
                    If Err.Number <> 0 Then p2 = p1
                    If (i >= p1 - 1 And i <= p2 - 1) Then
                        bCut = True
                        Exit For
                    End If
                Next
            Else
                ' Without IsVLD the StartPage..EndPage path cuts at most half the pages: with A =
                ' 10, pages are cut while Used is 0 to 4, so five are cut.
                bCut = (i >= StartPage - 1 And i <= EndPage - 1) And (IsVLD Or (Not IsVLD) And Used < A / 2)
            End If
            If bCut Then
                Used = Used + 1
                ' In range mode each matched page raises Used, but without IsVLD only the matches
                ' up to A / 2 are actually cut.
                If IsVLD Or (Not IsVLD) And Used <= A / 2 Then
                    If PercentCutMode Then
                        ' Percent values are scaled by the page size: a page 2000 pixels wide with
                        ' x = 5 gives ImgToX = 100.
                        ImgToX = ImgPages(i).Width / 100 * x
                        ImgToY = ImgPages(i).Height / 100 * y
                        ImgToW = ImgPages(i).Width / 100 * CutW
                        ImgToH = ImgPages(i).Height / 100 * CutH
                    Else
                        ImgToX = x
                        ImgToY = y
                        ImgToW = CutW
                        ImgToH = CutH
                    End If
                    ImgPages(i) = DrawPicZone("", ImgToX, ImgToY, ImgToW, ImgToH, JpegQuality, ImgPages(i), 0, 0, "", NoTip, 255, ToGray, Suc, OverWr, DisposeImageObj, 0)
                End If
            End If

            ' Centres the page on the canvas: a canvas 1000 wide and a page 800 wide give cx = 100 (x and y stay
            ' the cut of the next page).
            Dim cx As Integer = (tmax_Width - ImgPages(i).Width) / 2
            Dim cy As Integer = (tmax_Height - ImgPages(i).Height) / 2

            ' OverlayImgs draws the page onto the canvas at cx, cy and saves the result over the
            ' page's JPEG from the first pass, which CreateTiff then reads.
            ImgPages(i) = OverlayImgs("", cx, cy, ImgPages(i).Width, ImgPages(i).Height, "", FillCanvasImg, ImgPages(i), JpegQuality, AppPath & "/TifPages/" & Format(i + 1, "00000") & ".jpg", False, Opacity, True, ToGray, True, True, Suc, "0-1")
            FillCanvasImg = rsize_FillCanvasImg.Clone
            ProgInfos = i + 1 & "/" & A
            Application.DoEvents()
        Next
        tiffImg.Dispose()
        tiffImg = Nothing

        FillCanvasImg.Dispose()
        FillCanvasImg = Nothing

        rsize_FillCanvasImg.Dispose()
        rsize_FillCanvasImg = Nothing

        ' CreateTiff takes every file in TifPages ("*"), in name order, with CompressMode as the
        ' compression.
        CreateTiff(PageImg, "", SaveTiffFile, Nothing, False, AppPath & "/TifPages", IsVLD, "*", CompressMode, True, NoTip, ToGray, JpegQuality, Suc, True, "0-None,1-LZW,2-CT3,3-CT4,4-RLE")

        Return Used
    End Function
    '根据图片格式获取对应的图片解码/编码器
    Private Function GetEncoder(ByVal Format As Imaging.ImageFormat) As Imaging.ImageCodecInfo
        ' Looks up the codec whose FormatID equals the format's GUID in the decoder list; Nothing
        ' is returned when no codec matches.
        Dim codecs As Imaging.ImageCodecInfo() = Imaging.ImageCodecInfo.GetImageDecoders
        Dim codec As Imaging.ImageCodecInfo
        For Each codec In codecs
            If codec.FormatID = Format.Guid Then
                Return codec
            End If
        Next
        Return Nothing
    End Function

    '将pdf文件的padeRange页面成功转换成tiff格式并且保存到SaveTiffFile
    Public Function ConverPdfToTiff(PdfFile As String, SaveTiffFile As String, LicenseFile As String, Optional ByVal Startpage As Integer = 1, Optional EndPage As Integer = 0, Optional ByVal IsVLD As Boolean = False,
                                    Optional ByRef NoTip As Boolean = False, Optional ByVal Quality As Integer = 80, Optional ByVal CompressMode As Integer = 0, Optional ByVal Password As String = "", Optional ByVal CompressModeValue As String = "0-none,1-lzw,2-ct3,3-ct4,4-rle") As Boolean
        ' [Error] ends as True only when the save succeeds, so the function returns True on
        ' success.
        Dim [Error] As Boolean
        Dim License As New Aspose.Pdf.License
        On Error Resume Next
        ' A license that fails to load is skipped by Resume Next, and the conversion goes on
        ' without it.
        License.SetLicense(LicenseFile)
        On Error Resume Next
        Dim Used As Integer

        Dim doc As Aspose.Pdf.Document = New Aspose.Pdf.Document(PdfFile, Password)
        If doc Is Nothing Then Return False

        Dim ToDoPageCount As Integer = doc.Pages.Count
        ' Out-of-range bounds are clamped and reversed ones swapped: Startpage 8 with EndPage 3
        ' becomes 3 to 8.
        If EndPage = 0 Or EndPage > ToDoPageCount Then EndPage = ToDoPageCount
        If Startpage > ToDoPageCount Then Startpage = ToDoPageCount
        If Startpage > EndPage Then
            Dim i As Integer = Startpage
            Startpage = EndPage
            EndPage = i
        End If
        Used = EndPage - Startpage + 1
        ' Without IsVLD at most five pages are converted: pages 3 to 20 become 3 to 7.
        If (Not IsVLD) And Used > 5 Then
            Used = 5
            EndPage = Startpage + Used - 1
        End If

        Dim pdfConverter As New Aspose.Pdf.Facades.PdfConverter
        pdfConverter.Password = Password
        pdfConverter.BindPdf(doc)
        pdfConverter.StartPage = Startpage '调用该方法设置转换的起始页
        pdfConverter.EndPage = EndPage '调用该方法设置转换的结束页
        pdfConverter.DoConvert()
        Do
            ' CompressMode 0 to 3 choose None, LZW, CCITT3 and CCITT4; any other value gives RLE.
            If CompressMode = 0 Then
                On Error Resume Next
                pdfConverter.SaveAsTIFF(SaveTiffFile, Aspose.Pdf.Devices.CompressionType.None)
            ElseIf CompressMode = 1 Then
                On Error Resume Next
                pdfConverter.SaveAsTIFF(SaveTiffFile, Aspose.Pdf.Devices.CompressionType.LZW)
            ElseIf CompressMode = 2 Then
                On Error Resume Next
                pdfConverter.SaveAsTIFF(SaveTiffFile, Aspose.Pdf.Devices.CompressionType.CCITT3)
            ElseIf CompressMode = 3 Then
                On Error Resume Next
                pdfConverter.SaveAsTIFF(SaveTiffFile, Aspose.Pdf.Devices.CompressionType.CCITT4)
            Else
                On Error Resume Next
                pdfConverter.SaveAsTIFF(SaveTiffFile, Aspose.Pdf.Devices.CompressionType.RLE)
            End If
            ' Error 61 is a full disk; the save is retried until ShowDiskFullReport returns True
            ' or NoTip becomes True.
            If Err.Number = 61 And (Not NoTip) Then
                If ShowDiskFullReport(SaveTiffFile.Substring(0, 1), NoTip) Then Exit Do
            End If
        Loop While Err.Number = 61 And (Not NoTip)


        doc.Dispose()
        doc = Nothing
        ' Only a save that ended without error gives True.
        If Err.Number = 0 Then [Error] = True
        Return [Error]
    End Function
    '将PdfFile文件的指定页面逐页拆分保存到目标文件夹
    '返回实际拆分的页数,SavePathOrPdfFile参数指定保存路径
    Public Function SplitPdf(PdfFile As String, SavePathOrPdfFile As String, LicenseFile As String, _
                               Optional ByVal IsVLD As Boolean = False, Optional ByVal StartPage As Integer = 1, Optional EndPage As Integer = 0,
                               Optional ByRef NoTip As Boolean = False, Optional ByVal SplitPageRange As String = "", Optional ByVal Password As String = "") As Integer
        ' Each selected page is saved as its own PDF named FileName_PageNumber.pdf in the folder
        ' SavePathOrPdfFile. Returns the count of pages written, 0 when no document is loaded, or
        ' -1 when StartPage is out of range.
        Dim License As New Aspose.Pdf.License
        On Error Resume Next
        License.SetLicense(LicenseFile)
        On Error Resume Next
        Dim Used As Integer
        Dim doc As New Aspose.Pdf.Document(PdfFile, Password)
        If doc Is Nothing Then Return 0

        Dim ToDoPageCount As Integer = doc.Pages.Count
        If EndPage > ToDoPageCount Or EndPage < 1 Then EndPage = ToDoPageCount
        If StartPage < 1 Or StartPage > EndPage Then
            doc.Dispose()
            doc = Nothing
            Return -1
        End If
        Dim FName As String = System.IO.Path.GetFileNameWithoutExtension(PdfFile)
        Used = EndPage - StartPage + 1
        ' Without IsVLD, Used is capped at half the page count, rounded by the Integer conversion:
        ' 10 pages give 5.
        If (Not IsVLD) And Used > ToDoPageCount / 2 Then
            Used = ToDoPageCount / 2
        End If
        Dim Pagesets() As String = SplitPageRange.Split(",")
        Dim PageSet() As String
        Dim DoPageStart, DoPageEnd As Integer
        Dim UpperOne As Integer = Pagesets.GetUpperBound(0)
        Dim bok As Boolean = False
        Dim Cuted As Integer
        For i As Integer = 1 To ToDoPageCount
            ProgInfos = i & "/" & ToDoPageCount
            bok = False
            ' Pages are selected only while the running count Cuted is not above Used.
            If Not (Cuted > Used) Then
                If SplitPageRange = "" Then
                    If i >= StartPage And i <= EndPage Then
                        bok = True
                        Cuted = Cuted + 1
                    End If
                Else
                    ' SplitPageRange lists one-based pages and ranges such as "2-6,8,12-13",
                    ' matched against the loop's page number i.
                    For j As Integer = 0 To UpperOne 'GridCanvasPages 0-6,8,10,12-13,20 '
                        PageSet = Pagesets(j).Split("-")
                        DoPageEnd = 0
                        DoPageStart = PageSet(0)
                        On Error Resume Next
                        ' A single page has no PageSet(1); that index error is skipped, DoPageEnd
                        ' stays 0 and is set to DoPageStart.
                        DoPageEnd = PageSet(1)
                        If DoPageEnd = 0 Then DoPageEnd = DoPageStart

                        If i >= DoPageStart And i <= DoPageEnd Then
                            Cuted = Cuted + 1

                            bok = True
                            Exit For
                        End If
                    Next
                End If
                If bok Then
                    ' Each page goes into a new document of its own, which is saved and disposed
                    ' before the next page.
                    Dim pdfDocument As Aspose.Pdf.Document = New Aspose.Pdf.Document
                    pdfDocument.Pages.Add(doc.Pages(i))
                    Do
                        On Error Resume Next
                        pdfDocument.Save(SavePathOrPdfFile & "/" & FName & "_" & i & ".pdf", Aspose.Pdf.SaveFormat.Pdf)
                        If Err.Number = 61 And (Not NoTip) Then
                            If ShowDiskFullReport(SavePathOrPdfFile.Substring(0, 1), NoTip) Then Exit Do
                        End If
                        Application.DoEvents()
                    Loop While Err.Number = 61 And (Not NoTip)

                    pdfDocument.Dispose()
                    pdfDocument = Nothing
                End If
            End If
            Application.DoEvents()
        Next
        doc.Dispose()
        doc = Nothing
        Return Cuted
    End Function

    Public Function RoundDrawPicZone(InputFile As String, CropX As Integer, CropY As Integer, CropW As Integer, CropH As Integer, Radius As Integer,
                             Optional ByVal SavetoFile As String = "", Optional ByVal Opacity As Integer = 255, Optional ByRef NoTip As Boolean = False,
                             Optional ByVal ToGray As Boolean = False, Optional ByVal Quality As Integer = 80) As System.Drawing.Image
        ' Copies a CropW by CropH area starting at CropX, CropY, clipped to a rounded rectangle
        ' with transparent corners, saves it as PNG to SavetoFile and returns the bitmap.
        Dim MyPic As Bitmap
        MyPic = New Bitmap(InputFile)
        Dim bmp As Bitmap = New Bitmap(CropW, CropH, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim g As Graphics = Graphics.FromImage(bmp)
        Dim myPen As Pen = New Pen(Brushes.DarkRed, 2)
        Dim iw, ih As Integer

        ih = MyPic.Height
        iw = MyPic.Width
        g.Clear(Color.Transparent)
        Dim re As Rectangle = New Rectangle(0, 0, CropW, CropH)
        Dim pa As GraphicsPath = GetRoundedRectPath(re, Radius)
        pa.AddPath(pa, True)
        g.Clip = New Region(pa)
        g.Clear(Color.Transparent)
        ' Drawing the source at a negative offset moves the crop corner to the origin: with CropX
        ' = 50, source column 50 lands at column 0.
        g.DrawImage(MyPic, New Rectangle(-CropX, -CropY, iw, ih))
        Do
            On Error Resume Next
            bmp.Save(SavetoFile, System.Drawing.Imaging.ImageFormat.Png)
            If Err.Number = 61 And (Not NoTip) Then
                If ShowDiskFullReport(SavetoFile.Substring(0, 1), NoTip) Then Exit Do
            End If
            ' With ToGray, BmpToJpg rewrites the saved PNG at the same path.
            If ToGray Then
                On Error Resume Next
                BmpToJpg(SavetoFile, SavetoFile, Quality, True)
            End If
        Loop While Err.Number = 61 And (Not NoTip)

        MyPic.Dispose()
        MyPic = Nothing
        Return bmp
    End Function

    ''' <summary>
    ''' Builds a closed figure from four quarter arcs, each in a radius-by-radius box at one corner:
    ''' top-left from 180 degrees, top-right from 270, bottom-right from 0 and bottom-left from 90,
    ''' each sweeping 90 degrees.
    ''' </summary>
    Private Function RoundedRect(x As Integer, y As Integer, width As Integer, height As Integer, radius As Integer) As Aspose.Imaging.GraphicsPath
        Dim instance As New Aspose.Imaging.GraphicsPath()
        Dim A1 As New Aspose.Imaging.Rectangle(x, y, radius, radius)
        Dim ARC As New Aspose.Imaging.Shapes.ArcShape(A1, 180, 90)
        Dim figure As New Aspose.Imaging.Figure()
        figure.AddShape(ARC)
        A1.X = x + width - radius
        ARC = New Aspose.Imaging.Shapes.ArcShape(A1, 270, 90)
        figure.AddShape(ARC)

        A1.Y = y + height - radius
        ARC = New Aspose.Imaging.Shapes.ArcShape(A1, 0, 90)
        figure.AddShape(ARC)

        A1.X = x
        ARC = New Aspose.Imaging.Shapes.ArcShape(A1, 90, 90)
        figure.AddShape(ARC)

        figure.IsClosed = True
        instance.AddFigure(figure)
        Return instance
    End Function

    ''' <summary>
    ''' DiskPath is the drive letter, the first character of the save path. Opens that drive in
    ''' Explorer, then asks the user: Yes returns False, so the caller retries; No sets NoTip and
    ''' returns True; Cancel returns True and leaves NoTip as it is.
    ''' </summary>
    Private Function ShowDiskFullReport(DiskPath As String, ByRef NoTip As Boolean) As Boolean

        Shell("explorer.exe " & DiskPath & ":\", AppWinStyle.NormalFocus)

        ' The button flags add up to Yes, No and Cancel (1 + 2 = 3), and the icon flags to the
        ' exclamation icon (16 + 32 = 48).
        Dim uChoice As Integer = MsgBox(DiskPath & "盘空间不足，请释放空间后重试保存！" & vbCrLf & "是——重试" & vbCrLf & "否——取消，本消息下次不再提示" & vbCrLf & "取消——本消息下次继续提示", vbOKCancel + vbAbortRetryIgnore + vbCritical + vbQuestion, "消息")
        If Not uChoice = vbYes Then
            If uChoice = vbNo Then
                NoTip = True
            End If
            Return True
        End If
    End Function


    ''' <summary>
    ''' 将图片设置为半透明。
    ''' </summary>
    ''' <param name="Img">源图片。</param>
    ''' <param name="Opacity">透明度，如果为 0 是完全透明，如果为 0.1 是十分透明，如果为 1 则完全不透明。 </param>
    ''' <returns>半透明化后的 PNG 图片。</returns>
    Public Function SetImageOpacityByAspose(InputFile As String, LicenseFile As String, Optional Opacity As Single = 0.1,
                                            Optional ByRef Img As Aspose.Imaging.Image = Nothing, Optional ByVal SaveToFile As String = "", Optional ByRef NoTip As Boolean = False) As Aspose.Imaging.Image
        ' Draws the image into a new true-colour PNG with alpha, with every alpha value scaled by
        ' Opacity, saves it when SaveToFile is set and returns the PNG.
        Dim License As New Aspose.Imaging.License()
        On Error Resume Next
        License.SetLicense(LicenseFile)
        Dim image As Aspose.Imaging.Image
        ' Img is used when it is given; otherwise the image is loaded from InputFile.
        If Not (Img Is Nothing) Then image = Img Else image = Aspose.Imaging.Image.Load(InputFile)
        Dim pngObject As New Aspose.Imaging.FileFormats.Png.PngImage(image.Width, image.Height, Aspose.Imaging.FileFormats.Png.PngColorType.TruecolorWithAlpha)
        Dim graphicsPng As New Aspose.Imaging.Graphics(pngObject)
        Dim cm As New Aspose.Imaging.ColorMatrix()
        ' Matrix33 scales alpha: Opacity 0.1 turns a fully opaque pixel's alpha of 255 into about
        ' 26.
        cm.Matrix33 = Opacity

        Dim ia As New Aspose.Imaging.ImageAttributes()
        ia.SetColorMatrix(cm, Aspose.Imaging.ColorMatrixFlag.[Default], Aspose.Imaging.ColorAdjustType.Bitmap)
        graphicsPng.DrawImage(image, image.Bounds, Aspose.Imaging.GraphicsUnit.Pixel, ia)
        If SaveToFile <> "" Then
            Do
                On Error Resume Next
                pngObject.Save(SaveToFile)
                If Err.Number = 61 And (Not NoTip) Then
                    If ShowDiskFullReport(SaveToFile.Substring(0, 1), NoTip) Then Exit Do
                End If
            Loop While Err.Number = 61 And (Not NoTip)
        End If
        ' The source image is disposed here, including an image passed in through Img, so the
        ' caller can't use it afterwards.
        image.Dispose()
        image = Nothing
        Return pngObject
    End Function
End Class
