' Builds animated GIFs, loads and measures office, PDF and image documents through Aspose, and
' crops, zooms, fades and clips bitmaps, all as members of one partial class. Loaders set a
' license and then keep their result in a shared class field (SlidePres, PdfDocument,
' WordDocument, ExcelWorkBook, AsposeImage) as well as returning it. Image helpers chain into one
' another: CreateGif sizes its background with ZoomImg and centers frames with OverlayImgs,
' PngDrawZone calls ZoomImg and then SetOpacity, and CircleOvalCropImage crops with DrawPicZone
' before clipping to an ellipse. Errors are mostly suppressed with On Error Resume Next, so a
' failure usually shows up as Nothing, zero or a default size rather than an exception.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Runtime.InteropServices.ComTypes
Imports Aspose.BarCode
Imports Aspose.Words
Imports Aspose.Words.Drawing
Imports Aspose.Words.Tables
Imports System.Web
Imports Aspose.Words.Fields
Imports Gif.Components
Imports ThoughtWorks.QRCode.Codec
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports ThoughtWorks.QRCode.Codec.Util
Imports System.Threading
Imports System.Security.Cryptography
Imports System.Web.HttpUtility
Imports System.Drawing

Partial Public Class EvsaRexToolKits

#Region "生成Gif动画"
    ''' <summary>
    ''' 利用AnimatedGifEncoder类组件生成1个Gif动画，AGE为对象。
    ''' </summary>
    ''' <param name="AGE">要实例化的AnimatedGifEncoder对象，生命周期和整个Gif制作周期一致，直到bSaveMe=True时，它就需要销毁了。</param>
    ''' <param name="sOutGifFile">要生成Gif动画的路径，必须为*.gif后缀名。</param>
    ''' <param name="BackCanvas">背景画布。如果多张图片，那么只用第1个元素值作为背景画布。可选。</param>
    ''' <param name="Repeat">设置生成的Gif动画的重复播放次数。0表示无限重复播放。可选。</param>
    ''' <param name="Delay">设置生成的Gif动画的播放间隔时间(Millisecond),默认500ms。可选。</param>
    ''' <param name="InfilesForArray">要组成Gif动画的输入图片的路径，必须大于minFrames(5)张图片，③②①选1。可选。</param>
    ''' <param name="InputFile">要组成Gif动画的输入的单张图片的路径，③②①选1。可选。</param>
    ''' <param name="InputFold">将要把文件夹下的所有图片，组成Gif动画。可选。③②①选1。可选。</param>
    ''' <param name="ExtType">当要加载InputFold下的图片时，要加载什么类型的图片，默认*。①逗号格开。不能小于minFrames(5)个文件数。可选。</param>
    ''' <param name="bitmap">将1个Bitmap对象图像帧添加到AGE中。NULL为不用传入。可选。</param>
    ''' <param name="AddI">记录添加的张数，初始时为0，每次调用该函数记得传输。传入ByRef型。可选。</param>
    ''' <param name="IsVLD">强制图片张数满足为minFrames(5)。注意false将每个方向只取5张图片。可选。</param>
    ''' <param name="SaveMe">生成完毕，是否保存并释放AGE对象，保存后Gif生成完毕。可选。</param>
    ''' <param name="NoTip">磁盘满的时候，不再提示错误(Error 61)。ByRef传入。可选。</param>
    ''' <param name="MultiImages">是否将每张一个图片，作为放大缩小的逐步动画序列。可选。</param>
    ''' <param name="MaxW">多图变换时的最大宽度MaxWidth（不指定，则找到的最大宽度自动定义为MaxW），传入地址。之后可以一直用。可选。</param>
    ''' <param name="MaxH">多图变换时的最大高度MaxHeight（不指定，则找到的最大高度自动定义为MaxH），传入地址。之后可以一直用。可选。</param>
    ''' <param name="MulImages">多图变换时的图片列表（不指定，则找到的最大的宽高和对应的图序列图片集合将复制一份到此MulImages中），传入地址。第1次可不指定，之后要一直填入此数组。可选。</param>
    ''' <param name="OverWrite">是否覆盖已有Gif文件，默认No。可选。</param>
    ''' <param name="Suc">成功，返回True。ByRef传入。可选。</param>
    ''' <param name="DisposeImageObj">是否销毁，默认否。可选。</param>
    Public Function CreateGif(ByRef AGE As AnimatedGifEncoder, sOutGifFile As String, BackCanvas As String, Optional Repeat As Integer = 0, Optional Delay As Integer = 500, Optional InfilesForArray As String = "",
                                                                        Optional ByVal InputFile As String = "", Optional ByVal InputFold As String = "", Optional ExtType As String = "*", Optional ByRef bitmap As Bitmap = Nothing, Optional ByRef AddI As Integer = 0, Optional IsVLD As Boolean = False, Optional SaveMe As Boolean = True, Optional ByRef NoTip As Boolean = False,
                                                                        Optional ByVal MultiImages As Boolean = False, Optional ByRef MaxW As Integer = 0, Optional ByRef MaxH As Integer = 0, Optional ByRef MulImages As Bitmap() = Nothing, Optional OverWrite As Boolean = False, Optional ByRef Suc As Boolean = False, Optional DisposeImageObj As Boolean = False)
        ' Suc is cleared on every call, whichever of the batch, collect or single-frame paths
        ' follows.
        Suc = False
        ' AddI = 0 marks the first call of a sequence: a fresh encoder is started on the output
        ' file with the delay and repeat count. Later calls with AddI > 0 keep adding to the same
        ' ByRef AGE. In multi-image mode the collected list is also cleared here.
        If AddI = 0 Then
            AGE = Nothing
            AGE = New AnimatedGifEncoder()
            AGE.Start(sOutGifFile)
            AGE.SetDelay(Delay)
            AGE.SetRepeat(Repeat)
            If MultiImages = True Then MulImages = Nothing
        End If

        Dim gg As System.Drawing.Image = Nothing
        ''打开背景画布和所有要加的图片
        If MultiImages = False Then gg = Image.FromFile(BackCanvas)
        Dim ArrNums As Long = 0

        ' The batch path is taken when a CRLF list of files is given, or when InputFold names an
        ' existing folder (Dir with the Directory attribute returns a non-empty name). Any other
        ' call handles one image.
        If (InfilesForArray <> "" Or (InputFold <> "" And Dir(InputFold, FileAttribute.Directory) <> "")) Then
            Dim w, h, imgW, imgH As Integer
            Dim k As Long
            Dim infiles As String()
            Dim images As System.Drawing.Image()
            Dim image_canvas As System.Drawing.Image
            ' With a list, each line is one path. Otherwise GetFiles lists the folder filtered by
            ' ExtType.
            If InfilesForArray = "" Then infiles = GetFiles(InputFold, ArrNums, ExtType, False) Else infiles = Split(InfilesForArray, vbCrLf)
            ArrNums = infiles.Length
            ReDim images(ArrNums - 1)
            Dim p As Long
            ' Each image is loaded and MaxW/MaxH grow to the largest width and height seen.
            ' Because they are ByRef, the caller keeps them for later calls.
            For p = 0 To ArrNums - 1
                k = k + 1
                images(p) = Image.FromFile(infiles(p))
                On Error Resume Next
                If (MaxW < images(p).Width) Then MaxW = images(p).Width
                On Error Resume Next
                If (MaxH < images(p).Height) Then MaxH = images(p).Height
                ProgInfos = p & "/" & ArrNums
                Application.DoEvents()

                ' Without IsVLD the loop exits after loading index 5. For a 10-file list, p runs
                ' 0..5, k ends at 6, and only those 6 images are used.
                If (IsVLD = False And p >= 5) Then Exit For
            Next
            ' ArrNums is reset to the number actually loaded, so the frame loop never reads an
            ' unloaded slot.
            ArrNums = k

            ' With KeepZoomRatio 1, the background is stretched to exactly MaxW x MaxH and becomes
            ' the template for every frame.
            gg = ZoomImg("", MaxW, MaxH, 1, 255, gg, "", False, 80, False, False, False, False)

            For p = 0 To ArrNums - 1
                On Error Resume Next
                imgW = images(p).Width
                On Error Resume Next
                imgH = images(p).Height
                ' These offsets center the image on the canvas. For MaxW 400 and imgW 300, w = 50.
                ' For imgW 301, 49.5 rounds to even and gives 50.
                w = (MaxW - imgW) / 2
                h = (MaxH - imgH) / 2
                ' A smaller image is drawn at the offset on a clone of the background, so the
                ' shared template stays untouched; the clone is disposed once added. A full-size
                ' image is added as it is.
                If w <> 0 Or h <> 0 Then
                    image_canvas = CType(gg.Clone, System.Drawing.Image)
                    image_canvas = OverlayImgs("", w, h, imgW, imgH, "", image_canvas, CType(images(p), Bitmap), 80, "", False, 1, False, False, False, False, False, "0-1")
                    AGE.AddFrame(image_canvas)
                    image_canvas.Dispose()
                    image_canvas = Nothing
                Else
                    AGE.AddFrame(images(p))
                End If

                ProgInfos = p & "/" & ArrNums
                Application.DoEvents()
            Next
            ' The batch path always finishes and closes the GIF in the same call.
            SaveMe = True
        Else
            '制作第2张等其它张图片
            If (MultiImages = True) Then
                ' Multi-image mode only collects: the array grows by one, the image is stored at
                ' AddI and the running maxima are updated. No frame is written until SaveMe.
                ReDim Preserve MulImages(AddI)
                If bitmap IsNot Nothing Then
                    MulImages(AddI) = bitmap
                Else
                    MulImages(AddI) = Image.FromFile(InputFile)
                End If
                On Error Resume Next
                If (MaxW < MulImages(AddI).Width) Then MaxW = MulImages(AddI).Width
                On Error Resume Next
                If (MaxH < MulImages(AddI).Height) Then MaxH = MulImages(AddI).Height
                AddI = AddI + 1
            Else
                ' In single-frame mode a frame is written, and AddI advanced, only when IsVLD is
                ' True or AddI is already 5 or more.
                If IsVLD = True Or AddI >= 5 Then
                    If bitmap IsNot Nothing Then AGE.AddFrame(bitmap) Else AGE.AddFrame(Image.FromFile(InputFile))
                    ' Interlocked.Increment is what bumps the ByRef counter; the Math.Max result
                    ' is discarded.
                    Math.Max(Interlocked.Increment(AddI), AddI - 1)
                End If
            End If
        End If

        ' Finishing writes any collected multi-image frames, then Finish completes and closes the
        ' file. AGE becomes Nothing, so the next GIF needs a call with AddI = 0 to create a new
        ' encoder.
        If (SaveMe) Then
            ''如果多图变换gif，重新给gg
            If (MultiImages = True) Then
                Dim w, h, imgW, imgH As Integer
                Dim k, frames As Long
                Dim image_canvas As System.Drawing.Image
                ' The background is reloaded from BackCanvas and stretched now that the maxima
                ' include every collected image.
                gg = Image.FromFile(BackCanvas)
                gg = ZoomImg("", MaxW, MaxH, 1, 255, gg, "", False, 80, False, False, False, False)
                ' AddI holds the number of collected images. After three collect calls AddI is 3,
                ' so frames 0..2 are written here in collection order.
                frames = AddI
                For k = 0 To frames - 1
                    On Error Resume Next
                    imgW = MulImages(k).Width
                    On Error Resume Next
                    imgH = MulImages(k).Height
                    w = (MaxW - imgW) / 2
                    h = (MaxH - imgH) / 2
                    If w <> 0 Or h <> 0 Then
                        image_canvas = CType(gg.Clone, System.Drawing.Image)
                        image_canvas = OverlayImgs("", w, h, imgW, imgH, "", image_canvas, MulImages(k), 80, "", False, 1, False, False, False, False, False, "0-1")
                        AGE.AddFrame(image_canvas)
                        image_canvas.Dispose()
                        image_canvas = Nothing
                    Else
                        AGE.AddFrame(MulImages(k))
                    End If
                    ProgInfos = k & "/" & frames
                    Application.DoEvents()
                Next
            End If
            AGE.Finish()
            AGE = Nothing
        End If
    End Function
#End Region

    ''' <summary>
    ''' 根据MIME类型获取对应的编码器ImageCodecInfo信息。
    ''' </summary>
    Private Function GetEncoderInfo(ByVal mimeType As String) As ImageCodecInfo
        ' 对于未知的文件，我们故意返回null，告诉用户将直接复制而不用进行处理
        Dim j As Integer
        Dim encoders As ImageCodecInfo()
        ' The installed GDI+ encoders are scanned in order, and the first whose MimeType equals
        ' the argument (e.g. "image/png") is returned.
        encoders = ImageCodecInfo.GetImageEncoders()
        For j = 0 To encoders.Length - 1
            If encoders(j).MimeType = mimeType Then Return encoders(j)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' 使用aspose.slides控件加载PPT文档对象
    ''' </summary>
    ''' <param name="sFile">PPT的路径</param>
    ''' <returns>成功创建一个Aspose.Slides.Presentation文档对象.</returns>
    Public Function LoadPresentation(sFile As String, LicenseFile As String) As Aspose.Slides.Presentation
        ' SetLicense is called before the presentation is opened, so the document loads under that
        ' license. The result is also left in the shared SlidePres field, replacing any earlier
        ' reference without disposing it here.
        Dim license As Aspose.Slides.License = New Aspose.Slides.License()
        ' Neither a failing SetLicense nor a failing constructor raises an error. If the
        ' constructor fails, SlidePres is left Nothing and Nothing is returned.
        On Error Resume Next
        license.SetLicense(LicenseFile)
        ' Clearing the field first means a failed constructor cannot leave the previous
        ' presentation in place to be returned.
        SlidePres = Nothing
        SlidePres = New Aspose.Slides.Presentation(sFile)
        Return SlidePres
    End Function
    ''' <summary>
    ''' 使用aspose pdf控件加载PDF文档对象
    ''' </summary>
    ''' <param name="sFile">要加载的PDF文件路径</param>
    ''' <returns>返回aspose Pdf控件对象</returns>
    Public Function LoadPdfDocument(sFile As String, LicenseFile As String) As Aspose.Pdf.Document
        ' Same pattern as LoadPresentation: license first, then the document is stored in the
        ' shared PdfDocument field and returned.
        Dim license As Aspose.Pdf.License = New Aspose.Pdf.License()
        ' Errors do not raise here. If the constructor fails, PdfDocument is left Nothing and
        ' Nothing is returned.
        On Error Resume Next
        license.SetLicense(LicenseFile)
        PdfDocument = Nothing
        PdfDocument = New Aspose.Pdf.Document(sFile)
        Return PdfDocument
    End Function
    ''' <summary>
    ''' 使用aspose word控件加载Word文档对象
    ''' </summary>
    ''' <param name="sFile">要加载的Word文件路径</param>
    ''' <returns>返回aspose Word控件对象</returns>
    Public Function LoadWordDocument(sFile As String, LicenseFile As String) As Aspose.Words.Document
        ' Same pattern for Word: the document is kept in the shared WordDocument field and
        ' returned.
        Dim license As Aspose.Words.License = New Aspose.Words.License()
        ' Errors do not raise here. If the constructor fails, WordDocument is left Nothing and
        ' Nothing is returned.
        On Error Resume Next
        license.SetLicense(LicenseFile)
        WordDocument = Nothing
        WordDocument = New Aspose.Words.Document(sFile)
        Return WordDocument
    End Function

    ''' <summary>
    ''' 使用aspose cells控件加载Excel工作表对象
    ''' </summary>
    ''' <param name="sFile">要加载的Excel文件路径</param>
    ''' <returns>返回aspose Excel控件对象</returns>
    Public Function LoadExelWorkBook(sFile As String, LicenseFile As String) As Aspose.Cells.Workbook
        ' Same pattern for a workbook: the result is kept in the shared ExcelWorkBook field and
        ' returned.
        Dim license As Aspose.Cells.License = New Aspose.Cells.License()
        ' Errors do not raise here. If the constructor fails, ExcelWorkBook is left Nothing and
        ' Nothing is returned.
        On Error Resume Next
        license.SetLicense(LicenseFile)
        ExcelWorkBook = Nothing
        ExcelWorkBook = New Aspose.Cells.Workbook(sFile)
        Return ExcelWorkBook
    End Function

    ''' <summary>
    ''' 使用aspose Imaging图像控件加载图像对象
    ''' </summary>
    ''' <param name="sFile">导入的图像路径</param>
    ''' <returns>返回aspose Imaging控件对象</returns>
    Public Function LoadAsposeImage(sFile As String, LicenseFile As String) As Aspose.Imaging.Image
        Dim license As Aspose.Imaging.License = New Aspose.Imaging.License()
        ' If Load fails, img stays Nothing, so AsposeImage is overwritten with Nothing and Nothing
        ' is returned.
        On Error Resume Next
        license.SetLicense(LicenseFile)
        Dim img As Aspose.Imaging.Image = Aspose.Imaging.Image.Load(sFile)
        AsposeImage = img
        Return AsposeImage
    End Function
    ''' <summary>
    ''' 加载VB的系统图像对象
    ''' </summary>
    ''' <param name="ImageFile">Name of the image file.</param>
    Public Function LoadSysImage(ImageFile As String) As System.Drawing.Image
        ' No errors are suppressed here, so a missing or unreadable file raises to the caller.
        ' GDI+ keeps the file open until the returned image is disposed.
        Return Image.FromFile(ImageFile)
    End Function
    ''' <summary>
    ''' 获取PPT文档的总页数
    ''' </summary>
    ''' <param name="sFile">要获取的PPT文件路径.</param>
    ''' <returns>成功返回PPT文档的总页数，否则返回0. </returns>
    Public Function GetPPTPages(sFile As String) As Integer
        ' If the file cannot be opened, pres stays Nothing, the Count access fails, and
        ' slidesCount keeps its default 0.
        On Error Resume Next
        Dim pres As Aspose.Slides.Presentation = New Aspose.Slides.Presentation(sFile)
        Dim slidesCount As Integer = pres.Slides.Count
        Return slidesCount
    End Function
    ''' <summary>
    ''' 获取Word文档的总页数
    ''' </summary>
    ''' <param name="sFile">要获取的Word文件路径.</param>
    ''' <returns>成功返回Word文档的总页数，否则返回0. </returns>
    Public Function GetWordPages(sFile As String) As Integer
        ' Same fallback: any load failure leaves pagesCount at 0. Reading PageCount makes
        ' Aspose.Words lay out the whole document.
        On Error Resume Next
        Dim doc As Aspose.Words.Document = New Aspose.Words.Document(sFile)
        Dim pagesCount As Integer = doc.PageCount
        Return pagesCount
    End Function
    ''' <summary>
    ''' 获取一个PDF文档的总页数
    ''' </summary>
    ''' <param name="PdfW">返回Pdf第1页的宽度</param>
    ''' <param name="PdfH">返回Pdf第1页的高度</param>
    ''' <param name="Sfile">要获取的PDF文件路径.</param>
    ''' <returns>成功返回PDF文档的总页数，否则返回0. </returns>
    Public Function GetPDFPages(sFile As String, ByRef PdfW As Integer, ByRef PdfH As Integer, Optional Index As Integer = 1) As Integer
        On Error Resume Next
        ' The page count comes from Aspose.Pdf first. A result of exactly 1 is re-read through
        ' Aspose.Words, which then also supplies the page size.
        Dim pdfd As Aspose.Pdf.Document = New Aspose.Pdf.Document(sFile)
        Dim i As Integer = pdfd.Pages.Count
        If i = 1 Then
            pdfd.Dispose()
            pdfd = Nothing
            Dim docx As Aspose.Words.Document = New Aspose.Words.Document(sFile)
            i = docx.PageCount
            ' An Index outside 1..count falls back to the last page; for a 4-page file, Index 7 or
            ' 0 gives page 4. GetPageInfo is zero-based, hence Index - 1.
            If Index <= 0 Or Index > i Then Index = i
            PdfW = docx.GetPageInfo(Index - 1).WidthInPoints
            PdfH = docx.GetPageInfo(Index - 1).HeightInPoints
            docx = Nothing
        Else
            ' The Aspose.Pdf Pages collection is one-based, so the clamped Index is used directly.
            ' The width and height in points are rounded into the Integer ByRef outputs.
            If Index <= 0 Or Index > pdfd.Pages.Count Then Index = pdfd.Pages.Count
            PdfW = pdfd.Pages.Item(Index).PageInfo.Width
            PdfH = pdfd.Pages.Item(Index).PageInfo.Height
        End If
        ' A count of 0 is reported as 1; this includes the 0 left when the file failed to load and
        ' Count raised.
        If i = 0 Then i = 1
        Return i
    End Function
    ''' <summary>
    ''' 将Png文件剪切到指定的坐标，并生成新的内存Png文件，可以给出具体的压缩大小、旋转之后剪切。
    ''' </summary>
    '''<param name="PngFile">要剪切内容的Png文件</param>
    ''' <param name="SaveToFile">将剪切后的文件保存到指定的文件。</param>
    ''' <param name="x">剪切区域的起点横坐标。</param>
    ''' <param name="y">剪切区域的起点纵坐标。</param>
    ''' <param name="W">剪切区域的宽度。</param>
    ''' <param name="H">剪切区域的高度。</param>
    ''' <param name="Img">一个已经加载的Png图像，可以传入。</param>
    ''' <param name="ZoomNewW">是否先将Img缩放到指定的宽度，然后再进行剪切。不缩放传入0</param>
    ''' <param name="ZoomNewH">是否先将Img缩放到指定的高度，然后再进行剪切。不缩放传入0</param>
    ''' <param name="Opacity">透明度将设置为该值。不设置可以不传入。</param>
    ''' <param name="NoTip">指示是否不再提示用户磁盘错误。传入ByRef参数型</param>
    ''' <param name="Suc">表示是否成功被裁剪？传入ByRef参数型</param>
    ''' <param name="OverWrite">指定是否覆盖SaveToFile。默认为否</param>
    ''' <param name="ToGray">将彩色图片转换为灰度图片。默认不转换</param>
    ''' <param name="DisposeImageObj">是否销毁MyImg全局图像对象。</param>
    ''' <param name="RotateAngle">以顺时针为正方向，每次增加90度。指定旋转角度。</param>
    ''' <returns>返回已经剪切的Bitmap类型的图像对象。</returns>
    Public Function PngDrawZone(PngFile As String, SaveToFile As String, x As Integer, y As Integer, W As Integer, H As Integer, Optional ByRef Img As Image = Nothing,
                                Optional ZoomNewW As Integer = 0, Optional ZoomNewH As Integer = 0, Optional Opacity As Single = 255, Optional ByRef NoTip As Boolean = False,
                                Optional ByRef Suc As Boolean = False,
                                Optional OverWrite As Boolean = False, Optional ToGray As Boolean = False, Optional DisposeImageObj As Boolean = False, Optional RotateAngle As Integer = 0) As Image
        ' The working copy for the overwrite path lives in the application folder under
        ' SaveToFile's file name; the folder defaults to the executable's directory.
        If AppPath = "" Then AppPath = System.IO.Path.GetDirectoryName(Application.ExecutablePath)
        Dim FileName As String = AppPath & "\" & System.IO.Path.GetFileName(SaveToFile)
        Suc = False
        On Error Resume Next
        ' The file is loaded only when the caller passed no image. Nothing is returned when there
        ' is still no image or any earlier error is pending.
        If Img Is Nothing And PngFile <> "" Then Img = Image.FromFile(PngFile)
        If (Img Is Nothing Or Err.Number) Then Return Nothing
        ' Rotation happens before cropping, so x and y refer to the rotated image.
        If RotateAngle <> 0 Then Img = ImageRotate(Img, RotateAngle)
        Dim newGraphics As Graphics
        Dim bits As Image
        Dim newRect As Rectangle
        Dim w1 As Integer = Img.Width
        Dim h1 As Integer = Img.Height
        ' The source rectangle (x, y, W, H) is copied to 0,0 of a new W x H 32-bit ARGB bitmap;
        ' areas outside the source stay transparent.
        newRect = New Rectangle(x, y, W, H)
        bits = New Bitmap(W, H, PixelFormat.Format32bppArgb)
        newGraphics = Graphics.FromImage(bits)
        newGraphics.DrawImage(Img, New Rectangle(0, 0, W, H), newRect, GraphicsUnit.Pixel)
        ' Zooming happens only when ZoomNewW > 0. Opacity is applied inside ZoomImg and then reset
        ' to 255, so SetOpacity below does not apply it a second time.
        If ZoomNewW > 0 Then
            bits = ZoomImg("", ZoomNewW, ZoomNewH, 1, Opacity, bits, "", False, 80, False, False, False, False) : Opacity = 255
        End If
        If Opacity < 255 Then
            bits = SetOpacity("", bits, Opacity, "", "", True, "0-255")
        End If
        If SaveToFile <> "" Then
            Do
                ' With OverWrite, the crop is saved to the working copy first and Img is disposed,
                ' which releases the file lock. The result is then copied over SaveToFile and
                ' reloaded from there.
                If OverWrite = True Then
                    On Error Resume Next
                    bits.Save(FileName, System.Drawing.Imaging.ImageFormat.Png)
                    Img.Dispose()
                    Img = Nothing
                    If ToGray = True Then
                        On Error Resume Next
                        BmpToJpg(FileName, FileName, 90, True)
                    End If
                    FileCopy(FileName, SaveToFile)
                    If Dir(FileName) <> Dir(SaveToFile) Then Kill(FileName)
                    Img = Image.FromFile(SaveToFile)
                Else
                    On Error Resume Next
                    ' Without OverWrite, the PNG is written straight to SaveToFile. ToGray then
                    ' converts that file in place through BmpToJpg.
                    bits.Save(SaveToFile, System.Drawing.Imaging.ImageFormat.Png)
                    If ToGray = True Then
                        On Error Resume Next
                        BmpToJpg(SaveToFile, SaveToFile, 90, True)
                    End If
                End If
                ' Error 61 is VB's disk-full error. ShowDiskFullReport gets the drive letter and
                ' may set NoTip ByRef; a True result stops retrying, otherwise the save repeats
                ' while the error persists.
                If Err.Number = 61 And NoTip = False Then
                    If ShowDiskFullReport(SaveToFile.Substring(0, 1), NoTip) = True Then Exit Do
                End If
            Loop While Err.Number = 61 And NoTip = False
        End If
        ' With DisposeImageObj, the shared MyImg, Img and the crop are all released and the
        ' function returns Nothing. Otherwise Img is replaced by a clone of the crop, and that
        ' clone is returned with Suc True.
        If DisposeImageObj = True Then
            On Error Resume Next
            MyImg.Dispose() : MyImg = Nothing
            On Error Resume Next
            Img.Dispose() : Img = Nothing
            On Error Resume Next
            bits.Dispose() : bits = Nothing
        Else
            Img = bits.Clone
            On Error Resume Next
            bits.Dispose() : bits = Nothing
            Suc = True
            Return Img
        End If
        newGraphics.Dispose() : newGraphics = Nothing
        Suc = True
    End Function

    ''' <summary>
    ''' 对PNG透明图像文件进行缩放。
    ''' </summary>
    ''' <param name="PicFile">要缩放的图片文件。可以为空字符串</param>
    ''' <param name="Img">如果已经加载的图像。和PicFile不能同时为空。可以NULL</param>
    ''' <param name="NewWidth">新宽度的数值</param>
    ''' <param name="NewHeight">新高度的数值，如果等比例缩放，那么给0值</param>
    ''' <param name="KeepZoomRatio">是否按比例缩放，传1或不传表示不按比例缩放，传入正数0.x表示倍数。</param>
    ''' <param name="SavePath">将压缩后的PNG图片保存到指定的文件中。可以不传或NULL</param>
    ''' <param name="NoTip">指定不再提示磁盘是否不够用了？默认不提示而弹出提示窗口</param>
    ''' <param name="JpegQuality">JPG的质量[1-100]</param>
    ''' <param name="ToGray">是否将彩色图像转换为灰度图片。默认False</param>
    ''' <param name="Suc">指示是否成功调整了图像大小？传入ByRef参数型</param>
    ''' <param name="Opacity">透明度值[0-255]</param>
    ''' <param name="OverWrite">指定是否覆盖SavePath。默认为否</param>
    ''' <param name="DisposeImageObj">指定是否dispose掉MyImg全局透明图像对象和img图像。默认不销毁</param>
    ''' <returns>返回类似PS中无透明度的图片，只是存储文件大小更小了。</returns>
    Public Function ZoomImg(PicFile As String, NewWidth As Integer, NewHeight As Integer, Optional KeepZoomRatio As Single = 1,
                            Optional ByVal Opacity As Single = 255,
                            Optional ByRef Img As Bitmap = Nothing,
                            Optional SavePath As String = "", Optional ByRef NoTip As Boolean = False,
                            Optional JpegQuality As Integer = 80, Optional ToGray As Boolean = False, Optional ByRef Suc As Boolean = False, Optional ByVal OverWrite As Boolean = False, Optional DisposeImageObj As Boolean = False) As Bitmap
        On Error Resume Next
        ' The file is read only when no bitmap was passed in; any load error returns Nothing.
        If Img Is Nothing Then Img = Image.FromFile(PicFile)
        If (Err.Number) Then Return Nothing
        Dim NewImg As Image
        ' A KeepZoomRatio other than 1 scales both sides by that factor and ignores
        ' NewWidth/NewHeight; 0.5 on 800x600 gives 400x300. With 1, the image is stretched to
        ' exactly NewWidth x NewHeight.
        If KeepZoomRatio <> 1 Then
            NewImg = New Bitmap(Img, New Size(Img.Width * KeepZoomRatio, Img.Height * KeepZoomRatio))
        Else
            NewImg = New Bitmap(Img, NewWidth, NewHeight)
        End If
        If Opacity < 255 Then
            NewImg = SetOpacity("", NewImg, Opacity, "", "", True, "0-255")
        End If
        ' Saving is handed to SaveImageToFile, which receives the ByRef NoTip and Suc flags and
        ' the quality, gray and overwrite options.
        If SavePath <> "" Then SaveImageToFile(NewImg, SavePath, JpegQuality, NoTip, ToGray, Suc, OverWrite, DisposeImageObj)
        ' With DisposeImageObj True both images are disposed and Nothing is returned. Otherwise
        ' the result becomes the ByRef Img and a copy of it MyImg, and the old Img is not disposed here.
        If DisposeImageObj = True Then
            On Error Resume Next
            Img.Dispose() : Img = Nothing
            On Error Resume Next
            NewImg.Dispose() : NewImg = Nothing
        Else
            Img = NewImg
            MyImg = NewImg.Clone
            Return NewImg
        End If
    End Function

    ''' <summary>
    ''' Renders one page to JPEG in memory and wraps the stream in an Aspose.Pdf.Image, optionally
    ''' also writing the bytes to a file. The document is opened only when the ByRef PdfDocument is
    ''' Nothing and is handed back through it, so rendering several pages reuses one parsed file.
    ''' </summary>
    Public Function GetPdfPageImage(PdfFile As String, LicenseFile As String, Optional Quality As Integer = 98,
    Optional ByRef PdfDocument As Aspose.Pdf.Document = Nothing, Optional PageIndex As Integer = 1, Optional SaveToImgFile As String = "",
    Optional xResolution As Integer = 600, Optional yResolution As Integer = 600) As Aspose.Pdf.Image
        If PdfDocument Is Nothing Then
            Dim license As Aspose.Pdf.License = New Aspose.Pdf.License()
            On Error Resume Next
            license.SetLicense(LicenseFile)
            PdfDocument = New Aspose.Pdf.Document(PdfFile)
        End If
        Dim img As New Aspose.Pdf.Image
        ' PageIndex 0 selects the last page; other values are one-based page numbers.
        If PageIndex = 0 Then PageIndex = PdfDocument.Pages.Count
        Dim pdfPage As Aspose.Pdf.Page = PdfDocument.Pages(PageIndex)
        'Initialize new jpeg device
        Dim jpegDevice As New Aspose.Pdf.Devices.JpegDevice(pdfPage.PageInfo.Width, pdfPage.PageInfo.Height, New Aspose.Pdf.Devices.Resolution(xResolution, yResolution), Quality)
        'convert a particular page and save the image to stream
        img.ImageStream = New MemoryStream
        ' The device is sized to the page in points, at the given resolution and JPEG quality, and
        ' writes into the memory stream.
        jpegDevice.Process(pdfPage, img.ImageStream)
        ' Rewinding is needed so the Read below, and any later reader of ImageStream, starts from
        ' the first byte.
        img.ImageStream.Seek(0, SeekOrigin.Begin)
        If SaveToImgFile <> "" Then
            ' FileMode.Create truncates an existing file, and the whole stream is copied in one
            ' buffer sized to its length.
            Dim FS As New FileStream(SaveToImgFile, FileMode.Create, FileAccess.Write)
            Dim b(img.ImageStream.Length - 1) As Byte
            img.ImageStream.Read(b, 0, img.ImageStream.Length)
            On Error Resume Next
            FS.Write(b, 0, img.ImageStream.Length)
            On Error Resume Next
            FS.Flush() : FS.Close() : FS.Dispose() : FS = Nothing
        End If
        Return img
    End Function
    ''' <summary>
    ''' 切取图片为用户可以指定的Width*Height的区域，生成PNG透明图片。
    ''' </summary>
    ''' <param name="InputFile">要切取的文件</param>
    ''' <param name="CropX">要切取的区域的左上角的横坐标</param>
    ''' <param name="CropY">要切取的区域的左上角的纵坐标</param>
    ''' <param name="CropW">要切取的区域的宽度</param>
    ''' <param name="CropH">要切取的区域的高度</param>
    ''' <param name="Radius">切取的图形的圆角或椭圆角度</param>
    ''' <param name="SavetoFile">存储文件路径</param>
    ''' <param name="Opacity">透明度，0-255.0为完全透明。255为完全不透明</param>
    ''' <param name="IsCircle">True为圆形剪切，False为椭圆形剪切</param>
    ''' <param name="NoTip">指定不再提示磁盘是否不够用了？默认不提示而弹出提示窗口，传入ByRef</param>
    ''' <param name="ToGray">将生成的图片转换为灰度图片？默认为否</param>
    ''' <param name="Quality">要输出的png，png为色彩数字越高，清晰度越高，文件越大</param>
    Public Function CircleOvalCropImage(InputFile As String, CropX As Integer, CropY As Integer, CropW As Integer, CropH As Integer,
                                        Radius As Integer, LicenseFile As String, Optional SavetoFile As String = "", Optional Opacity As Integer = 255,
                                        Optional IsCircle As Boolean = False, Optional ByRef NoTip As Boolean = False, Optional ToGray As Boolean = False, Optional Quality As Integer = 80) As Aspose.Imaging.Image
        ' A rectangular crop is made first by DrawPicZone into a working bitmap file, whose folder
        ' defaults to the current directory. Aspose then loads that file for clipping.
        Dim bitmapCrop As Bitmap = Nothing

        If AppPath = "" Then AppPath = Directory.GetCurrentDirectory()
        Dim CropFileName As String = AppPath & "/CustomShapeCut.bmp"
        DrawPicZone(InputFile, CropX, CropY, CropW, CropH, 98, bitmapCrop, 0, 0, CropFileName, NoTip, Opacity, ToGray, False, True, True, 0)
        '创建内存Aspose图像对象
        Dim license As Aspose.Imaging.License = New Aspose.Imaging.License()
        On Error Resume Next
        license.SetLicense(LicenseFile)
        Dim img As Aspose.Imaging.Image = Aspose.Imaging.Image.Load(CropFileName)

        ' Create an instance of PngImage to represent the image
        Dim objImage As New Aspose.Imaging.FileFormats.Png.PngImage(CropW, CropH, Aspose.Imaging.FileFormats.Png.PngColorType.TruecolorWithAlpha)
        Dim objGraphics As New Aspose.Imaging.Graphics(objImage)

        objGraphics.Clear(Aspose.Imaging.Color.Transparent)

        Dim clipPath As New Aspose.Imaging.GraphicsPath()

        Dim figure As New Aspose.Imaging.Figure()
        ' Add an ellipse to the figure
        If IsCircle = True Then If CropW > CropH Then CropW = CropH Else CropH = CropW
        ' The ellipse is inscribed in 0,0,CropW,CropH. Used as the clip region, it limits the
        ' image drawn at the origin to that shape.
        Dim Shape As Aspose.Imaging.Shapes.EllipseShape = New Aspose.Imaging.Shapes.EllipseShape(New Aspose.Imaging.RectangleF(0, 0, CropW, CropH))
        figure.AddShape(Shape)

        ' Add the figure to the GraphicsPath
        clipPath.AddFigure(figure)
        objGraphics.Clip = New Aspose.Imaging.Region(clipPath)


        ' Draw the image to the graphics object
        objGraphics.DrawImage(img, New Aspose.Imaging.Point(0, 0))

        ' Initialize PngOptions 
        Dim pngOptions As New Aspose.Imaging.ImageOptions.PngOptions()
        pngOptions.ColorType = Aspose.Imaging.FileFormats.Png.PngColorType.GrayscaleWithAlpha
        ' Set the ColorType of PngImage as TruecolorWithAlpha
        pngOptions.ColorType = Aspose.Imaging.FileFormats.Png.PngColorType.TruecolorWithAlpha

        ' Save the image to the output file
        Do
            ' Each pass saves the PNG and optionally converts it to gray. A disk-full error 61
            ' shows the report, which may end the loop or set NoTip; otherwise the save is retried
            ' until the error is not 61.
            On Error Resume Next
            objImage.Save(SavetoFile, pngOptions)
            If (Err.Number = 61 And NoTip = False) Then
                If ShowDiskFullReport(SavetoFile.Substring(0, 1), NoTip) = True Then Exit Do
            End If
            If ToGray = True Then
                On Error Resume Next
                BmpToJpg(SavetoFile, SavetoFile, Quality, True)
            End If
        Loop Until (Err.Number <> 61 Or NoTip = True)
        img.Dispose()
        img = Nothing
        ' Only the loaded crop is disposed. The drawn PngImage is returned to the caller, who owns
        ' it.
        Return objImage
    End Function
    ''' <summary>
    ''' Builds a closed rounded-rectangle path from four corner arcs whose box is radius pixels
    ''' wide, so radius acts as the arc diameter. Arcs go clockwise from the top left, and
    ''' CloseFigure joins them with straight edges.
    ''' </summary>
    Private Function GetRoundedRectPath(ByVal rect As Rectangle, ByVal radius As Integer) As GraphicsPath
        ' Gets a rounded Rectangle
        Dim diameter As Integer = radius
        ' The rectangle moves up-left one pixel, and the arc box is one pixel smaller than
        ' diameter. For rect 0,0,100,50 with radius 20, the arcs are 19x19 boxes at x -1 or 79 and
        ' y -1 or 29.
        rect.Offset(-1, -1)
        Dim arcRectangle As New Rectangle(rect.Location, New Size(diameter - 1, diameter - 1))
        Dim roundedPath As New GraphicsPath()

        ' top left arc  
        roundedPath.AddArc(arcRectangle, 180, 90)

        ' top right arc  
        arcRectangle.X = rect.Right - diameter
        roundedPath.AddArc(arcRectangle, 270, 90)

        ' bottom right arc  
        arcRectangle.Y = rect.Bottom - diameter
        roundedPath.AddArc(arcRectangle, 0, 90)

        ' bottom left arc 
        arcRectangle.X = rect.Left
        roundedPath.AddArc(arcRectangle, 90, 90)

        roundedPath.CloseFigure()
        Return roundedPath
    End Function
End Class
