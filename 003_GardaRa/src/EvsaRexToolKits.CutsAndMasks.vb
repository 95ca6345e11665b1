' Image cutting, masking and conversion helpers of the EvsaRexToolKits partial class, built on
' System.Drawing and the Aspose PDF and Imaging libraries. Two entry points copy their arguments
' into shared Thread* fields and start a background thread on ThreadForImageMulCut or
' ThreadForCutMultipageImage, so those fields are the hand-off and must be filled before Start.
' The other functions run on the caller's thread: they render PDF pages to image files, write ARGB
' pixel arrays out as BMP, draw solid shapes on a bitmap, and lay rectangle, rounded-rectangle and
' text masks over Aspose images. Most of the saving paths share one pattern: retry the save while
' it fails with VB error 61 (disk full) unless NoTip is set, let ShowDiskFullReport end the loop,
' then optionally post-process the file with BmpToJpg or DrawPicZone.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Bitmap
Imports System.Drawing.Drawing2D
Imports System.Math
Imports System.Web
Imports System.IO
Imports Gif.Components
Imports System.Drawing.Text
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Aspose.Slides
Imports Aspose.Slides.Animation

Imports Aspose.Cells
Imports Aspose.Words
Imports Aspose.Pdf
Imports Aspose.Imaging
Imports Aspose.Psd
Imports ThoughtWorks.QRCode
Imports ThoughtWorks.QRCode.Codec
Imports ThoughtWorks.QRCode.Codec.Data
Imports System.Threading
Imports Aspose.BarCode
Imports System.Security.Cryptography

Imports ByteScout.TextRecognition

Partial Public Class EvsaRexToolKits


#Region "图像操作和处理"

    '多线程图片编辑操作多图裁剪
    Public Function ThreadForImageMulCuts(
                                      CutFile As String,
                                      CutSavepath As String,
                                      CutSavename As String,
                                      Optional CutSaveExt As String = "",
                                      Optional CropRange As String = "",
                                      Optional CutPercentMode As Boolean = True,
                                      Optional Quality As Integer = 80,
                                      Optional ByRef NoTip As Boolean = False,
                                      Optional Togray As Boolean = False) As Integer

        ' ThreadHasExit is cleared before the worker starts, so a caller polling it sees the new
        ' run as unfinished until it is set again.
        ThreadHasExit = False

        ' The worker method takes no arguments, so every input travels through these shared
        ' Thread* fields; they must all be assigned before Start, and a later call overwrites
        ' them.
        ThreadFile = CutFile
        ThreadSavepath = CutSavepath
        ThreadSavename = CutSavename
        ThreadExt = CutSaveExt
        ThreadCropRange = CropRange
        ThreadCutPercentMode = CutPercentMode
        ThreadQuality = Quality
        ' NoTip is copied by value into the field, so the worker gets the flag as it stood at the
        ' time of the call.
        ThreadNoTip = NoTip
        ThreadTogray = Togray


        ' The thread is started and not joined, so the function returns at once without waiting
        ' for the cuts.
        Dim myThreadForCutImageMulti As New Threading.Thread(AddressOf ThreadForImageMulCut)
        myThreadForCutImageMulti.Start()

    End Function

    '将PDF文件转换为图像序列
    '约定了导出大小的，所以不能用于导出图像预览。
    Public Function ConvertPdfToImages(
                                             PdfFile As String,
                                             LicenseFile As String,
                                             Savepath As String,
                                             SaveName As String,
                                             SaveExt As String,
                                             Optional Quality As Integer = 98,
                                             Optional StartPage As Integer = 1,
                                             Optional EndPage As Integer = 0,
                                             Optional SaveToImgFile As String = "",
                                             Optional xResolution As Integer = 600,
                                             Optional yResolution As Integer = 600,
                                             Optional IsVld As Boolean = False,
                                             Optional ByRef NoTip As Boolean = False,
                                             Optional ToGray As Boolean = False,
                                             Optional ByRef PageCount As Integer = 1,
                                             Optional ForPre As Boolean = False) As Integer

        Dim pdfcf1 As Aspose.Pdf.Devices.JpegDevice
        HasExit = False
        Dim myPdfLicense As New Aspose.Pdf.License
        ' From here to the end of the function On Error Resume Next is in force, so a bad license,
        ' an unreadable PDF or a failed page write does not raise, and execution carries on with
        ' the next statement.
        On Error Resume Next
        myPdfLicense.SetLicense(LicenseFile)
        Dim mypdf As New Aspose.Pdf.Document(PdfFile)
        ' PageCount is ByRef and reports the real page count of the document to the caller,
        ' whatever range was asked for.
        PageCount = mypdf.Pages.Count  'pdf实际页数

        Dim myImage As New Aspose.Pdf.Image

        ' An EndPage of 0 or less, or one past the last page, means the last page: with 12 pages,
        ' EndPage 0 or 20 becomes 12. Aspose.Pdf page numbers start at 1.
        If EndPage <= 0 Or EndPage > mypdf.Pages.Count Then EndPage = mypdf.Pages.Count
        ' An empty or out-of-range start returns -1 before any page is rendered, for example
        ' StartPage 5 with EndPage 3, or StartPage 15 in a 12-page file.
        If StartPage > EndPage Or StartPage > mypdf.Pages.Count Then
            mypdf.Dispose()
            mypdf = Nothing
            Return -1
        End If

        Dim n As Integer
        ' ErrCount is the number of pages in the range; its only use is the page cap applied when
        ' IsVld is False.
        Dim ErrCount As Integer = EndPage - StartPage + 1

        For i = StartPage To EndPage

            Dim pdfpage As Aspose.Pdf.Page = mypdf.Pages(i)
            ' A new JpegDevice per page sizes the output to that page's own PageInfo width and
            ' height at the requested resolution and JPEG quality, so pages of different sizes
            ' each render at their own size.
            pdfcf1 = New Aspose.Pdf.Devices.JpegDevice(pdfpage.PageInfo.Width, pdfpage.PageInfo.Height, New Aspose.Pdf.Devices.Resolution(xResolution, yResolution), Quality)

            ' Each page gets a fresh MemoryStream, and it is rewound after rendering so the format
            ' conversion and the file write below read from the start.
            myImage.ImageStream = New MemoryStream()
            pdfcf1.Process(pdfpage, myImage.ImageStream)
            myImage.ImageStream.Seek(0, SeekOrigin.Begin)


            ' n counts rendered pages; it drives the _n suffix of the file names and the returned
            ' total.
            n += 1

            If SaveToImgFile <> "" Or EndPage >= StartPage Then
                ' A multi-page range names files SaveName_n.ext and a single page gives
                ' SaveName.ext. With ForPre the numbering starts at 0, so pages 2 to 4 give _1,
                ' _2, _3, or _0, _1, _2 with ForPre. A name passed in SaveToImgFile is kept for a
                ' single page.
                If SaveToImgFile = "" Then
                    If StartPage <> EndPage Then
                        If ForPre Then
                            SaveToImgFile = Savepath & "/" & SaveName & "_" & n - 1 & "." & SaveExt
                        Else
                            SaveToImgFile = Savepath & "/" & SaveName & "_" & n & "." & SaveExt
                        End If
                    Else
                        SaveToImgFile = Savepath & "/" & SaveName & "." & SaveExt
                    End If
                Else
                    If EndPage <> StartPage Then
                        If ForPre Then
                            SaveToImgFile = Savepath & "/" & SaveName & "_" & n - 1 & "." & SaveExt
                        Else
                            SaveToImgFile = Savepath & "/" & SaveName & "_" & n & "." & SaveExt
                        End If
                    End If
                End If
                ' JpegDevice gives JPEG bytes; a picture named .png, .bmp, .gif or .tif is written in that format.
                Dim fmt As System.Drawing.Imaging.ImageFormat = Nothing
                ' Only the extension of the final path decides; .jpg, .jpeg or any other extension
                ' leaves the JPEG bytes as they are.
                Select Case IO.Path.GetExtension(SaveToImgFile).ToLower
                    Case ".png" : fmt = System.Drawing.Imaging.ImageFormat.Png
                    Case ".bmp" : fmt = System.Drawing.Imaging.ImageFormat.Bmp
                    Case ".gif" : fmt = System.Drawing.Imaging.ImageFormat.Gif
                    Case ".tif", ".tiff" : fmt = System.Drawing.Imaging.ImageFormat.Tiff
                End Select
                If fmt IsNot Nothing Then
                    ' The JPEG stream is decoded into a Bitmap and re-encoded into a new stream,
                    ' which replaces the old one before the write.
                    Dim pic As New System.Drawing.Bitmap(myImage.ImageStream)
                    myImage.ImageStream = New MemoryStream() : pic.Save(myImage.ImageStream, fmt) : pic.Dispose()
                    myImage.ImageStream.Seek(0, SeekOrigin.Begin)
                End If

                ' FileMode.Create overwrites an existing file of the same name; the whole stream
                ' is copied into a byte array sized to its length and written in one call.
                Dim vmFileOut As New FileStream(SaveToImgFile, FileMode.Create, FileAccess.Write)
                Dim tmpByte(myImage.ImageStream.Length - 1) As Byte
                myImage.ImageStream.Read(tmpByte, 0, myImage.ImageStream.Length)
                On Error Resume Next
                vmFileOut.Write(tmpByte, 0, myImage.ImageStream.Length)
                On Error Resume Next
                vmFileOut.Flush()
                vmFileOut.Close()
                vmFileOut.Dispose()
                vmFileOut = Nothing
            End If

            ' ProgInfos holds progress as page/last-page text, so it reads "3/12" once page 3 of a
            ' range ending at 12 is done.
            ProgInfos = i & "/" & EndPage
            ' Without IsVld the loop stops once half the range is rendered, rounding up: 10 pages
            ' stop after 5, 3 pages stop after 2 (2 >= 1.5), and a single page still gives 1.
            If IsVld = False And n >= ErrCount / 2 Then
                Exit For
            End If

        Next

        mypdf.Dispose()
        mypdf = Nothing

        ' The result is the number of pages rendered, or -1 from the range check above.
        Return n
    End Function


    '多线程按不规则帧裁剪图片或者PDF文件
    Public Function ThreadForCutMultipageImageFrames(
                                        InFile As String,
                                        SavePath As String,
                                        x As Single,
                                        y As Single,
                                        CutW As Single,
                                        Cuth As Single,
                                        Optional IsVIPVLD As Boolean = False,
                                        Optional PercentCutMode As Boolean = True,
                                        Optional StartPage As Integer = 1,
                                        Optional EndPage As Integer = 0,
                                        Optional LincenseFile As String = "",
                                        Optional CropPagespRange As String = "",
                                        Optional Quality As Integer = 80,
                                        Optional ToGray As Boolean = False,
                                        Optional TiffCompressMode As Integer = 0,
                                        Optional ByRef NoTip As Boolean = False,
                                        Optional BackCanvasFile As String = "",
                                        Optional GifRepeat As Integer = 0,
                                        Optional GifDelay As Integer = 500,
                                        Optional TranspRed As Integer = -1,
                                        Optional TranspGreen As Integer = -1,
                                        Optional TranspBlue As Integer = -1,
                                        Optional TiffCompvalue As String = "0-None,1-LZW,2-CT3,3-CT4,4-RLE"
                                        ) As Integer
        ThreadHasExit = False

        ThreadFile = InFile
        ThreadSavepath = SavePath
        ThreadVLD = IsVIPVLD
        ThreadLincensFile = LincenseFile
        ThreadCutX = x
        ThreadCutY = y
        ThreadCutW = CutW
        ThreadCutH = Cuth
        ' The crop rectangle x, y, CutW, Cuth is stored exactly as given, with PercentCutMode
        ' stored beside it for the worker.
        ThreadCutPercentMode = PercentCutMode
        ThreadStartpage = StartPage
        ThreadEndPage = EndPage
        ThreadNoTip = NoTip
        ThreadCropRange = CropPagespRange
        ThreadTiffCompressMode = TiffCompressMode
        ThreadBackCanvasFile = BackCanvasFile
        ' The GIF repeat and delay and the three transparent colour components are handed over
        ' unchanged, including their -1 defaults.
        ThreadRepeat = GifRepeat
        ThreadDelay = GifDelay
        ThreadTranspRed = TranspRed
        ThreadTranspGreen = TranspGreen
        ThreadTranspBlue = TranspBlue
        ThreadTogray = ToGray

        ' ThreadForCutMultipageImage is started on a new thread, and the function returns without
        ' waiting for it.
        Dim myThreadForCutImage As New Threading.Thread(AddressOf ThreadForCutMultipageImage)
        myThreadForCutImage.Start()

    End Function

    '将ARGB像素数据数组保存为图像文件
    Public Function SaveImageDataByteArrayToFile(
                                        ByRef ImageByteDataArray() As Integer,
                                        LicenseFile As String,
                                        Width As Integer,
                                        Height As Integer,
                                        SaveToFile As String,
                                        Optional InputFile As String = "",
                                        Optional Alpha As Integer = 255,
                                        Optional ToGray As Boolean = False,
                                        Optional JpegQuality As Integer = 80,
                                        Optional ByRef NoTip As Boolean = False) As System.Drawing.Image

        ' The Aspose.Imaging license is applied before any image is created.
        Dim myImagingLicense As New Aspose.Imaging.License
        myImagingLicense.SetLicense(LicenseFile)
        Dim myBmpOptions As New Aspose.Imaging.ImageOptions.BmpOptions
        myBmpOptions.BitsPerPixel = LF_FACESIZE
        myBmpOptions.Compression = Aspose.Imaging.FileFormats.Bmp.BitmapCompression.Rgb
        myBmpOptions.ResolutionSettings.HorizontalResolution = 300
        myBmpOptions.ResolutionSettings.VerticalResolution = 300
        ' FileCreateSource binds the new image to SaveToFile, so the BMP is created on disk at
        ' that path.
        myBmpOptions.Source = New Aspose.Imaging.Sources.FileCreateSource(SaveToFile, False)
        Dim myRasterImage As Aspose.Imaging.RasterImage = CType(Aspose.Imaging.Image.Create(myBmpOptions, Width, Height), Aspose.Imaging.RasterImage)
        ' The array is written over the full bounds as 32-bit ARGB values, one Integer per pixel
        ' in row order, so it must hold at least Width*Height entries: 100 by 50 needs 5000.
        myRasterImage.SaveArgb32Pixels(myRasterImage.Bounds, ImageByteDataArray)

        ' The save is retried while it fails with VB error 61, the disk-full code, and NoTip is
        ' False; ShowDiskFullReport gets the drive letter from the first character of the path,
        ' and when it returns True the retries end. With NoTip set, a failed save is not retried.
        Do
            On Error Resume Next
            myRasterImage.Save(SaveToFile)
            If Err.Number = 61 And Not NoTip Then
                If ShowDiskFullReport(SaveToFile.Substring(0, 1), NoTip) Then
                    Exit Do
                End If
            Else
                ' After a save that did not fail with error 61 and with ToGray set, BmpToJpg runs
                ' in place on the same path with JpegQuality.
                If ToGray Then
                    On Error Resume Next
                    BmpToJpg(SaveToFile, SaveToFile, JpegQuality, True)
                End If
            End If
        Loop While Err.Number = 61 And Not NoTip

        ' The result is read back from disk with Image.FromFile, which keeps the file open for as
        ' long as the returned bitmap lives.
        Dim myBitmap As System.Drawing.Bitmap = CType(System.Drawing.Image.FromFile(SaveToFile), System.Drawing.Bitmap)
        ' An Alpha below 255 passes the bitmap through SetOpacity, and its result becomes the
        ' returned image; an Alpha of 255 returns the bitmap unchanged.
        If Alpha < 255 Then
            myBitmap = SetOpacity("", myBitmap, Alpha, "", NoTip, True, "0-255")
        End If

        SaveImageDataByteArrayToFile = myBitmap
        ' Only the Aspose raster image is disposed here; the System.Drawing bitmap goes to the
        ' caller, who then owns it.
        myRasterImage.Dispose()
        myRasterImage = Nothing

    End Function

    '创建纯色块图像（矩形、圆形、椭圆形）
    Public Function CreatePureColorBlockImage(
                                        W As Integer,
                                        H As Integer,
                                        Red As Integer,
                                        Green As Integer,
                                        Blue As Integer,
                                        Optional ByRef BackImg As System.Drawing.Image = Nothing,
                                        Optional x As Integer = 0,
                                        Optional y As Integer = 0,
                                        Optional ShapeType As Integer = 0,
                                        Optional Filled As Boolean = True,
                                        Optional Alpha As Single = 255,
                                        Optional SaveToFile As String = "",
                                        Optional PenWidth As Single = 1,
                                        Optional JpegQuality As Integer = 80,
                                        Optional DisposeImg As Boolean = True,
                                        Optional ShapeTypeValue As String = "0-矩形，1-圆形，2-椭圆形") As System.Drawing.Image

        Dim resultImg As System.Drawing.Image
        Dim myBitmap As System.Drawing.Bitmap
        ' Without BackImg, a 32bpp ARGB canvas of W by H is made. With one, the shape is drawn on
        ' the caller's image itself, which must be a Bitmap for the cast to work.
        If BackImg Is Nothing Then
            myBitmap = New System.Drawing.Bitmap(W, H, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Else
            myBitmap = CType(BackImg, System.Drawing.Bitmap)
        End If

        ' CInt rounds Alpha to an Integer, and Color.FromArgb needs each of its four components in
        ' 0 to 255.
        Dim myColor As System.Drawing.Color = System.Drawing.Color.FromArgb(CInt(Alpha), Red, Green, Blue)
        Dim myGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(myBitmap)
        ' Clearing to Transparent wipes the whole bitmap, including a passed BackImg, so the
        ' result holds only the shape.
        myGraphics.Clear(System.Drawing.Color.Transparent)

        ' ShapeType 1 makes a circle by shrinking both sides to the smaller one: W 200 and H 120
        ' give 120 by 120.
        If ShapeType = 1 Then
            If W > H Then
                W = H
            Else
                H = W
            End If
        End If

        Dim myRect As New System.Drawing.Rectangle(0, 0, W, H)
        ' x and y take effect only with BackImg; a new canvas always draws from its top-left
        ' corner.
        If BackImg IsNot Nothing Then myRect = New System.Drawing.Rectangle(x, y, W, H)

        Dim myBrush As New System.Drawing.SolidBrush(myColor)
        Dim myPen As New System.Drawing.Pen(myBrush, PenWidth)

        ' Filled ShapeTypes 1 and 2 both use FillEllipse and differ only by the squaring above,
        ' and a filled ShapeType outside 0 to 2 draws nothing. Outline mode draws an ellipse for
        ' any type other than 0.
        If Filled Then
            If ShapeType = 0 Then
                myGraphics.FillRectangle(myBrush, myRect)
            ElseIf ShapeType = 1 Then
                myGraphics.FillEllipse(myBrush, myRect)
            ElseIf ShapeType = 2 Then
                myGraphics.FillEllipse(myBrush, myRect)
            End If
        Else
            If ShapeType = 0 Then
                myGraphics.DrawRectangle(myPen, myRect)
            Else
                myGraphics.DrawEllipse(myPen, myRect)
            End If
        End If

        ' The file is written before any disposal below, so it is saved whatever DisposeImg says.
        If SaveToFile <> "" Then
            SaveImageToFile(myBitmap, SaveToFile, JpegQuality, True, False, False, True, False)
        End If

        ' With DisposeImg, the drawing is released, the caller's BackImg is disposed and set to
        ' Nothing, and Nothing is returned, so only the saved file remains.
        If DisposeImg Then
            myBitmap.Dispose()
            myBitmap = Nothing
            If BackImg IsNot Nothing Then
                BackImg.Dispose()
                BackImg = Nothing
            End If
            resultImg = Nothing
        Else
            ' Otherwise two separate clones are made, one returned and one put back into BackImg,
            ' and the drawn bitmap is disposed. When BackImg was passed in, that bitmap is the
            ' caller's original object, which the clone in BackImg now replaces.
            resultImg = CType(myBitmap.Clone(), System.Drawing.Image)
            BackImg = CType(myBitmap.Clone(), System.Drawing.Image)
            myBitmap.Dispose()
            myBitmap = Nothing
        End If

        Return resultImg
    End Function

    '给图像添加带透明度的纯色蒙版层
    Public Function AddPureMaskLayerTomageWithOpacity(
                                        BackImageFile As String,
                                        LicenseFile As String,
                                        X As Integer,
                                        Y As Integer,
                                        W As Integer,
                                        H As Integer,
                                        Optional MaskLayerColorRed As Integer = 255,
                                        Optional MaskLayerColorGreen As Integer = 255,
                                        Optional MaskLayerColorBlue As Integer = 255,
                                        Optional Alpha As Integer = 255,
                                        Optional ByRef BackImg As Aspose.Imaging.Image = Nothing,
                                        Optional FullOverlay As Boolean = True,
                                        Optional SaveToFile As String = "",
                                        Optional JpegQuality As Integer = 80,
                                        Optional ToGray As Boolean = False,
                                        Optional ByRef NoTip As Boolean = False) As Aspose.Imaging.Image

        Dim imgW, imgH As Integer
        Dim myPngOptions As Aspose.Imaging.ImageOptions.PngOptions
        Dim maskImg As Aspose.Imaging.Image
        Dim myGraphics As Aspose.Imaging.Graphics
        Dim myFigure As Aspose.Imaging.Figure
        Dim myPath As Aspose.Imaging.GraphicsPath
        Dim maskColor As Aspose.Imaging.Color

        ' The license is set and the file loaded only when no BackImg is passed; a passed image is
        ' used as it is, and BackImageFile is then ignored.
        If BackImg Is Nothing Then
            Dim myImagingLicense As New Aspose.Imaging.License
            myImagingLicense.SetLicense(LicenseFile)
            BackImg = Aspose.Imaging.Image.Load(BackImageFile)
        End If

        ' The mask is built at the full background size, so it can be drawn at 0,0 and line up
        ' pixel for pixel.
        imgW = BackImg.Width
        imgH = BackImg.Height

        myPngOptions = New Aspose.Imaging.ImageOptions.PngOptions
        myPngOptions.ColorType = Aspose.Imaging.FileFormats.Png.PngColorType.GrayscaleWithAlpha
        ' The mask lives on a MemoryStream source, so it is never written to disk.
        myPngOptions.Source = New Aspose.Imaging.Sources.StreamSource(New MemoryStream())

        ' FullOverlay replaces X, Y, W and H with the whole image: a 1920 by 1080 background gives
        ' the rectangle 0, 0, 1920, 1080.
        If FullOverlay Then
            X = 0
            Y = 0
            W = imgW
            H = imgH
        End If

        maskImg = Aspose.Imaging.Image.Create(myPngOptions, imgW, imgH)
        myGraphics = New Aspose.Imaging.Graphics(maskImg)
        ' The mask starts fully transparent, so outside the rectangle, drawing it leaves the
        ' background untouched.
        myGraphics.Clear(Aspose.Imaging.Color.Transparent)

        myFigure = New Aspose.Imaging.Figure
        myFigure.AddShape(New Aspose.Imaging.Shapes.RectangleShape(New Aspose.Imaging.RectangleF(X, Y, W, H)))
        myPath = New Aspose.Imaging.GraphicsPath
        ' Alpha sets how much of the background shows through the coloured rectangle: 255 covers
        ' it, 128 lets about half show through, and 0 leaves it unchanged.
        maskColor = Aspose.Imaging.Color.FromArgb(Alpha, MaskLayerColorRed, MaskLayerColorGreen, MaskLayerColorBlue)
        myPath.AddFigure(myFigure)
        myGraphics.FillPath(New Aspose.Imaging.Brushes.SolidBrush(maskColor), myPath)

        ' Drawing on BackImg changes the caller's image in place, and that same object is
        ' returned.
        myGraphics = New Aspose.Imaging.Graphics(BackImg)
        myGraphics.DrawImage(maskImg, 0, 0)

        ' Nothing is saved when SaveToFile is empty; otherwise the save follows the same error-61
        ' retry and ToGray step as SaveImageDataByteArrayToFile.
        If SaveToFile <> "" Then
            Do
                On Error Resume Next
                BackImg.Save(SaveToFile)
                If Err.Number = 61 And Not NoTip Then
                    If ShowDiskFullReport(SaveToFile.Substring(0, 1), NoTip) Then
                        Exit Do
                    End If
                Else
                    If ToGray Then
                        On Error Resume Next
                        BmpToJpg(SaveToFile, SaveToFile, JpegQuality, True)
                    End If
                End If
            Loop While Err.Number = 61 And Not NoTip
        End If

        myGraphics = Nothing
        Return BackImg
    End Function

    '按圆角矩形裁剪图像
    Public Function RoundConnerCropImage(
                                        InputFile As String,
                                        CropX As Integer,
                                        CropY As Integer,
                                        CropW As Integer,
                                        CropH As Integer,
                                        LicenseFile As String,
                                        Optional SavetoFile As String = "",
                                        Optional Opacity As Integer = 255,
                                        Optional ByRef NoTip As Boolean = False,
                                        Optional Quality As Integer = 80,
                                        Optional Radius As Integer = 300) As Aspose.Imaging.Image

        ' The source is loaded as a RasterImage, and the output is a new PNG image of the same
        ' width and height, cleared to transparent.
        Dim srcImg As Aspose.Imaging.Image = TryCast(Aspose.Imaging.Image.Load(InputFile), Aspose.Imaging.RasterImage)
        RoundConnerCropImage = New Aspose.Imaging.FileFormats.Png.PngImage(srcImg.Width, srcImg.Height)
        Dim myGraphics As New Aspose.Imaging.Graphics(RoundConnerCropImage)
        myGraphics.Clear(Aspose.Imaging.Color.Transparent)

        Dim myPath As New Aspose.Imaging.GraphicsPath
        ' RoundedRect builds the rounded outline from the crop rectangle and Radius. That outline
        ' becomes the clip region, so drawing the whole source at 0,0 paints only the pixels
        ' inside it.
        Dim roundPath As Aspose.Imaging.GraphicsPath = RoundedRect(CropX, CropY, CropW, CropH, Radius)
        myPath.AddPath(roundPath)
        myGraphics.Clip = New Aspose.Imaging.Region(myPath)
        ' The cut-out stays at its original position on a canvas of the source size, with
        ' everything outside the rounded rectangle transparent; the result is neither moved to the
        ' origin nor trimmed.
        myGraphics.DrawImage(srcImg, New Aspose.Imaging.Point(0, 0))

        Dim myPngOptions As New Aspose.Imaging.ImageOptions.PngOptions
        ' TruecolorWithAlpha keeps the transparent corners and surround in the saved PNG.
        myPngOptions.ColorType = Aspose.Imaging.FileFormats.Png.PngColorType.TruecolorWithAlpha

        ' Disk-full retries follow the same rule as the other saves here; the function's own name
        ' holds the return value, which is the new PNG image.
        Do
            On Error Resume Next
            RoundConnerCropImage.Save(SavetoFile, myPngOptions)
            If Err.Number = 61 And Not NoTip Then
                If ShowDiskFullReport(SavetoFile.Substring(0, 1), NoTip) Then
                    Exit Do
                End If
            End If
        Loop While Err.Number = 61 And Not NoTip

        ' Only the source is disposed; the returned image belongs to the caller.
        srcImg.Dispose()
        srcImg = Nothing

    End Function

    '用Aspose创建文字镂空蒙版图像
    Public Function CreateMaskTextCutOutImageByAspose(
                                        BackImageFile As String,
                                        LicenseFile As String,
                                        CutOutText As String,
                                        Fontname As String,
                                        Fontsize As Single,
                                        TextX As Integer,
                                        TextY As Integer,
                                        Optional TextW As Integer = 0,
                                        Optional TextH As Integer = 0,
                                        Optional MaskLayerColorRed As Integer = 255,
                                        Optional MaskLayerColorGreen As Integer = 255,
                                        Optional MaskLayerColorBlue As Integer = 255,
                                        Optional MaskLayerAlpha As Integer = 255,
                                        Optional ByRef BackImg As Aspose.Imaging.Image = Nothing,
                                        Optional FontBold As Integer = 0,
                                        Optional FontItalic As Integer = 0,
                                        Optional Strikeout As Integer = 0,
                                        Optional FontUnderline As Integer = 0,
                                        Optional SaveToFile As String = "",
                                        Optional JpegQuality As Integer = 80,
                                        Optional AddLayerMask As Integer = 1,
                                        Optional ByRef NoTip As Integer = 0,
                                        Optional ToGray As Integer = 0,
                                        Optional TrueCut As Integer = 0) As Aspose.Imaging.Image

        ' AppPath falls back to the executable's folder, which holds the temporary copies made
        ' below.
        If AppPath = "" Then
            AppPath = System.IO.Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath)
        End If

        Dim srcImg As System.Drawing.Image
        Dim fileExt As String = System.IO.Path.GetExtension(BackImageFile)
        ' The background is first opened with System.Drawing, only to measure the text and read
        ' the image size. If FromFile fails with error 5, the file is copied under AppPath as
        ' TextCutout plus its extension, and that copy is opened instead.
        If BackImageFile <> "" Then
            On Error Resume Next
            srcImg = System.Drawing.Image.FromFile(BackImageFile)
            If Err.Number = 5 Then
                On Error Resume Next
                FileCopy(BackImageFile, AppPath & "\TextCutout" & fileExt)
                On Error Resume Next
                srcImg = System.Drawing.Image.FromFile(AppPath & "\TextCutout" & fileExt)
            End If
        Else
            ' With no file name, the passed BackImg is saved to Tmp.bmp under AppPath and read
            ' back for the same measuring.
            If BackImg IsNot Nothing Then
                BackImg.Save(AppPath & "\Tmp.bmp")
                srcImg = System.Drawing.Image.FromFile(AppPath & "\Tmp.bmp")
            End If
        End If

        Dim myGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(srcImg)
        Dim myFontStyle As System.Drawing.FontStyle
        ' Each nonzero flag adds one FontStyle bit; if all are zero the style stays Regular, the
        ' enum's zero value.
        If FontBold <> 0 Then
            myFontStyle = System.Drawing.FontStyle.Bold
        End If
        If FontItalic <> 0 Then
            myFontStyle = myFontStyle Or System.Drawing.FontStyle.Italic
        End If
        If Strikeout <> 0 Then
            myFontStyle = myFontStyle Or System.Drawing.FontStyle.Strikeout
        End If
        If FontUnderline <> 0 Then
            myFontStyle = myFontStyle Or System.Drawing.FontStyle.Underline
        End If

        Dim myFont As New System.Drawing.Font(Fontname, Fontsize, myFontStyle)
        Dim textSize As System.Drawing.SizeF = myGraphics.MeasureString(CutOutText, myFont)
        ' The font is scaled so the text measures TextW across: 24 pt text that measures 300 px
        ' with TextW 150 becomes 12 pt. TextW 0 keeps the given size.
        If TextW <> 0 Then Fontsize = Fontsize * TextW / textSize.Width
        ' The font is rebuilt at the scaled size and measured again, and this second size sets the
        ' text rectangle of the mask.
        myFont = New System.Drawing.Font(Fontname, Fontsize, myFontStyle)
        textSize = myGraphics.MeasureString(CutOutText, myFont)
        myGraphics.Dispose()
        myGraphics = Nothing
        myFont.Dispose()
        myFont = Nothing

        Dim imgW As Integer = srcImg.Width
        Dim imgH As Integer = srcImg.Height
        ' The System.Drawing image is disposed here because FromFile keeps its file open; the
        ' temporary copies are deleted next, and a missing temporary file is ignored.
        srcImg.Dispose()
        srcImg = Nothing

        On Error Resume Next
        Kill(AppPath & "\TextCutout" & fileExt)
        On Error Resume Next
        Kill(AppPath & "\Tmp.bmp")

        Dim myPngOptions As Aspose.Imaging.ImageOptions.PngOptions
        Dim maskImg As Aspose.Imaging.Image
        Dim maskGraphics As Aspose.Imaging.Graphics
        Dim myFigure As Aspose.Imaging.Figure
        Dim asposeFontStyle As Aspose.Imaging.FontStyle
        Dim asposeFont As Aspose.Imaging.Font
        Dim textRect As Aspose.Imaging.Rectangle
        Dim myStringFormat As Aspose.Imaging.StringFormat

        ' The Aspose copy of the background is loaded only when none was passed, with the same
        ' error-5 fallback through a copy under AppPath.
        If BackImg Is Nothing Then
            Dim myImagingLicense As New Aspose.Imaging.License
            myImagingLicense.SetLicense(LicenseFile)
            On Error Resume Next
            BackImg = Aspose.Imaging.Image.Load(BackImageFile)
            If Err.Number = 5 Then
                If AppPath = "" Then
                    AppPath = System.IO.Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath)
                End If
                fileExt = System.IO.Path.GetExtension(BackImageFile)
                On Error Resume Next
                FileCopy(BackImageFile, AppPath & "\TextCutout" & fileExt)
                On Error Resume Next
                BackImg = Aspose.Imaging.Image.Load(AppPath & "\TextCutout" & fileExt)
            End If
        End If

        myPngOptions = New Aspose.Imaging.ImageOptions.PngOptions
        myPngOptions.ColorType = Aspose.Imaging.FileFormats.Png.PngColorType.GrayscaleWithAlpha
        myPngOptions.Source = New Aspose.Imaging.Sources.StreamSource(New MemoryStream())

        ' The mask matches the measured image size and starts transparent.
        maskImg = Aspose.Imaging.Image.Create(myPngOptions, imgW, imgH)
        maskGraphics = New Aspose.Imaging.Graphics(maskImg)
        maskGraphics.Clear(Aspose.Imaging.Color.Transparent)
        myFigure = New Aspose.Imaging.Figure

        ' The same style flags are rebuilt as an Aspose FontStyle, so the drawn text matches the
        ' measured one.
        If FontBold <> 0 Then
            asposeFontStyle = Aspose.Imaging.FontStyle.Bold
        End If
        If FontItalic <> 0 Then
            asposeFontStyle = asposeFontStyle Or Aspose.Imaging.FontStyle.Italic
        End If
        If Strikeout <> 0 Then
            asposeFontStyle = asposeFontStyle Or Aspose.Imaging.FontStyle.Strikeout
        End If
        If FontUnderline <> 0 Then
            asposeFontStyle = asposeFontStyle Or Aspose.Imaging.FontStyle.Underline
        End If

        asposeFont = New Aspose.Imaging.Font(Fontname, Fontsize, asposeFontStyle)
        ' The text rectangle starts at TextX, TextY and takes the measured width and height,
        ' rounded to whole pixels.
        textRect = New Aspose.Imaging.Rectangle(TextX, TextY, CInt(textSize.Width), CInt(textSize.Height))
        myStringFormat = New Aspose.Imaging.StringFormat
        myFigure.AddShape(New Aspose.Imaging.Shapes.TextShape(CutOutText, textRect, asposeFont, myStringFormat))

        ' With AddLayerMask nonzero, the text shape and a rectangle over the whole image share one
        ' figure and are filled as one path in the mask colour. With 0 nothing is filled, so the
        ' mask stays transparent and the background is left as it was.
        If AddLayerMask <> 0 Then
            myFigure.AddShape(New Aspose.Imaging.Shapes.RectangleShape(New Aspose.Imaging.RectangleF(0, 0, imgW, imgH)))
            Dim myPath As New Aspose.Imaging.GraphicsPath
            Dim maskColor As Aspose.Imaging.Color = Aspose.Imaging.Color.FromArgb(MaskLayerAlpha, MaskLayerColorRed, MaskLayerColorGreen, MaskLayerColorBlue)
            myPath.AddFigure(myFigure)
            maskGraphics.FillPath(New Aspose.Imaging.Brushes.SolidBrush(maskColor), myPath)
        End If

        ' The mask is drawn onto BackImg itself, so the caller's image is changed and returned.
        maskGraphics = New Aspose.Imaging.Graphics(BackImg)
        maskGraphics.DrawImage(maskImg, 0, 0)

        If SaveToFile <> "" Then
            Do
                On Error Resume Next
                BackImg.Save(SaveToFile)
                If Err.Number = 61 And Not NoTip Then
                    If ShowDiskFullReport(SaveToFile.Substring(0, 1), NoTip) Then
                        Exit Do
                    End If
                End If
            Loop While Err.Number = 61 And Not NoTip

            ' TrueCut acts only when a file was saved: DrawPicZone runs on that file over the text
            ' rectangle with MaskLayerAlpha and writes its result back to the same path.
            If TrueCut <> 0 Then
                DrawPicZone(SaveToFile, TextX, TextY, CInt(textSize.Width), CInt(textSize.Height), JpegQuality, Nothing, 0, 0, SaveToFile, NoTip, MaskLayerAlpha, False, False, True, True, 0)
            End If
        End If

        maskGraphics = Nothing
        Return BackImg
    End Function

#End Region
End Class ' EvsaRexToolKits
