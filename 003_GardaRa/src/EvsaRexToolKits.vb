' Converts images between colour depths and holds the state of a COM-visible toolkit class.
' MySetGetImgBit loads a file with GDI+ and reports its source depth. For 16, 24, 32, 48 or 64
' bits it redraws the pixels through ConvertTo16BitImage or ConvertTo24OrAboveBitImage and passes
' the new bitmap to SaveImageToFile. ConverToBitByAsposePSDAndImage goes through Aspose.PSD
' instead: it builds a PsdImage and saves it with options chosen from the output extension,
' retrying when the disk is full. Public fields and properties expose MyImg, the GIF encoder and
' the Aspose document objects to COM callers.
Imports System.Runtime.InteropServices
Imports Gif.Components
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Imaging
Imports Aspose
Imports System.IO


Imports System.Runtime.CompilerServices

<ComVisible(True)>
<ClassInterface(ClassInterfaceType.AutoDual)>
Partial Public Class EvsaRexToolKits

#Region "类变量开始"
    Private Path, BackPic, ForPic As String
    Private GifFile As String
    Private SavePath As String
    ''' <summary>
    ''' Shared encoder; NewAGE replaces it and returns that same reference, so the caller and this
    ''' object work on one encoder.
    ''' </summary>
    Public AGE As AnimatedGifEncoder
    ''' <summary>
    ''' Bitmap slots sized by NewImages.
    ''' </summary>
    Public Images() As Bitmap
    Public MyAsposeImage As Aspose.Imaging.Image
    Private BackImg As System.Drawing.Image
    Private ForImg As Bitmap
    Private AppTitle As String = "YCEvtarioTools"
    Private Const RegGifProg As String = "GifPro"
    Private TextW, TextH, x, y, BoardW, FontSize, Alpha As Integer
    Private Angle As Single = 0
    Private CutOut As Boolean
    Private CenterX, CenterY As Integer
    Private Const LF_FACESIZE As Integer = 32
    Private Const SYSTEM_FONT As Integer = 13
    Private MaxW, MaxH As Integer
    Private AppPath, ShortAppPath, SettingPath As String
    ''' <summary>
    ''' Written only through the write-only Abort property.
    ''' </summary>
    Private AbortMe As Boolean
    Private BackPicBox, ForPicBox As System.Windows.Forms.PictureBox
    ''' <summary>
    ''' Current working bitmap behind Image, Width and Height, so Width and Height raise a
    ''' NullReferenceException until it has been set.
    ''' </summary>
    Public MyImg As Bitmap
    Public oStreamReader As System.IO.StreamReader
    Public HasExit As Boolean
    ''' <summary>
    ''' Exposed read-write as ThrdHasExit.
    ''' </summary>
    Public ThreadHasExit As Boolean
    Private oProcess As System.Diagnostics.Process

#End Region
#Region "API 声明"
    '获取短文件名
    Private Declare Function GetShortPathName Lib "kernel32" Alias "GetShortPathNameA" (ByVal lpszLongPath As String,
                                     ByRef lpszShortPath As String,
                                     ByVal cchBuffer As Long) As Long

    ''' <summary>
    ''' Like GetShortPathName above, this Declare has no Ansi or Unicode modifier, so VB marshals
    ''' its String arguments as ANSI, which matches the A-suffixed entry point named in Alias.
    ''' </summary>
    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hWnd As Integer,
                                     ByVal lpOperation As String,
                                     ByVal lpFile As String,
                                     ByVal lpParameters As String,
                                     ByVal lpDirectory As String,
                                     ByVal nShowCmd As Integer) As Integer
#End Region
#Region "API 声明 缩放图片函数"

    Private Declare Function GetWidHeight Lib "ImageHandle.dll" (PicFileName As String, ByRef Width As Integer, ByRef Hight As Integer) As Boolean
    Private Declare Function PicsOverLayer Lib "ImageHandle.dll" (BackPicFilename As String, ForPicFilename As String, OutPicFilename As String,
                           Left As Integer, Top As Integer, Optional Alpha As Integer = 0, Optional Transperance As Integer = 100) As Boolean
    Private Declare Function RotatePicture Lib "ImageHandle.dll" (PicFileName As String, OutFileName As String, Angle As Integer, R As Integer, g As Integer, b As Integer, Optional Quality As Integer = 80) As Boolean

    Private Declare Function DrawPicZone Lib "ImageHandle.dll" (PicFileName As String,
   OutFileName As String, x As Integer, y As Integer,
   Width As Integer, Height As Integer, Optional Quality As Integer = 80) As Boolean
    Private Declare Function MaskCopy Lib "ImageHandle.dll" (mask As String, dst As String, x As Integer, y As Integer, Optional R As Integer = 0, Optional g As Integer = 0, Optional b As Integer = 0, Optional Alpha As Integer = 50, Optional beta As Integer = 50) As Boolean
    ''' <summary>
    ''' Unlike the path-based calls above, these x-prefixed calls pass images as Integer values, the
    ''' kind xLoadImage returns.
    ''' </summary>
    Private Declare Function xLoadImage Lib "ImageHandle.dll" (file As String) As Integer
    Private Declare Function xSaveImage Lib "ImageHandle.dll" (Img As Integer, file As String) As Boolean
    Private Declare Sub xReleaseImage Lib "ImageHandle.dll" (Img As Integer)

    Private Declare Sub xMaskCopy Lib "ImageHandle.dll" (mask As Integer, dst As Integer, x As Integer, y As Integer, Optional R As Integer = 0, Optional g As Integer = 0, Optional b As Integer = 0, Optional Alpha As Integer = 20, Optional beta As Integer = 80)
#End Region
#Region "缩放图片C++ md声明终止"
#Region "旋转图片"

#End Region
#End Region

#Region "Aspose数据"
    ''' <summary>
    ''' Set from outside through WordDoc, PdfDoc, PPTDoc and AspImage; AspImage reads and writes
    ''' AsposeImage, not MyAsposeImage, and ExcelWorkBook has no property, only this public field.
    ''' </summary>
    Public PdfDocument As Aspose.Pdf.Document
    Public WordDocument As Aspose.Words.Document
    Public SlidePres As Aspose.Slides.Presentation
    Public ExcelWorkBook As Aspose.Cells.Workbook
    Public AsposeImage As Aspose.Imaging.Image


#End Region

    Public ProgInfos As String
    Public Tiff As System.Drawing.Image
    Public Gif As System.Drawing.Image
    ''' <summary>
    ''' Text returned by the ThreadDoResult property.
    ''' </summary>
    Public MulDosResult As String
    Private ThreadFile As String
    Private ThreadSavepath As String
    Private ThreadExt As String
    Private ThreadLincensFile As String
    Private ThreadVLD As Boolean
    Private ThreadSavename As String
    Private ThreadJpgQuality As Integer
    Private ThreadOpacity As Single
    Private ThreadStartpage As Integer
    Private ThreadEndPage As Integer
    Private ThreadTogray As Boolean
    Private ThreadNoTip As Boolean
    Private ThreadXRes As Integer
    Private ThreadYRes As Integer
    Private ThreadSaveImgToGivenFile As String
    Private ThreadCutX As Single
    Private ThreadCutY As Single
    Private ThreadCutW As Single
    Private ThreadCutH As Single
    Private ThreadMulCutOps As String
    Private ThreadTiffCompressMode As Integer
    Private ThreadCutPercentMode As Boolean
    Private ThreadCropRange As String
    Private ThreadBackCanvasFile As String
    Private ThreadRepeat As Integer
    Private ThreadDelay As Integer
    Private ThreadTranspRed As Integer
    Private ThreadTranspGreen As Integer
    Private ThreadTranspBlue As Integer
    Private ThreadQuality As Integer
    Private ThreadInputPdfs As String
    Private ThreadOutPutPdf As String
    Private ThreadHasMegeredFolds As Integer
    Private ThreadHasMegerdFiles As Integer
    Private ThreadMergePdfDoc As Aspose.Pdf.Document
    Private ThreadFromFold As String
    Private ThreadFromInputFolder As String
    Private ThreadIncludeSubFolders As Integer
    Private ThreadEachSubFolderAsSingleOutPdf As Boolean

#Region "struct DocLines"

#End Region
#Region "类属性"

    Public ReadOnly Property ThreadDoResult As String
        Get
            Return MulDosResult
        End Get
    End Property

    Public ReadOnly Property Width As Integer
        Get
            Return MyImg.Width
        End Get
    End Property

    Public ReadOnly Property Height As Integer
        Get
            Return MyImg.Height
        End Get
    End Property

    Public WriteOnly Property Abort As Boolean
        Set(value As Boolean)
            AbortMe = True
        End Set
    End Property

    Public WriteOnly Property WordDoc As Aspose.Words.Document
        Set(value As Aspose.Words.Document)
            WordDocument = value
        End Set
    End Property

    Public WriteOnly Property PdfDoc As Aspose.Pdf.Document
        Set(value As Aspose.Pdf.Document)
            PdfDocument = value
        End Set
    End Property

    Public WriteOnly Property PPTDoc As Aspose.Slides.Presentation
        Set(value As Aspose.Slides.Presentation)
            SlidePres = value
        End Set
    End Property

    Public Property Image As System.Drawing.Image
        Get
            Return MyImg
        End Get
        Set(value As System.Drawing.Image)
            ' CType means that assigning an Image that is not a Bitmap, such as a Metafile, raises
            ' InvalidCastException, while Nothing passes through and clears MyImg.
            MyImg = CType(value, Bitmap)
        End Set
    End Property

    Public Property AspImage As Aspose.Imaging.Image
        Get
            Return AsposeImage
        End Get
        Set(value As Aspose.Imaging.Image)
            AsposeImage = value
        End Set
    End Property

    Public Property ThrdHasExit As Boolean
        Get
            Return ThreadHasExit
        End Get
        Set(value As Boolean)
            ThreadHasExit = value
        End Set
    End Property

#End Region
#Region "类增加的实例方法对象"
    ''' <summary>
    ''' GIF编码器
    ''' </summary>
    ''' <returns></returns>
    Public Function NewAGE() As AnimatedGifEncoder
        ' Each call drops the previous reference held in AGE and starts a fresh encoder.
        AGE = New AnimatedGifEncoder
        Return AGE
    End Function

    Public Function NewImages(ByVal Count As Integer) As Bitmap()
        ' Upper bound is Count - 1, so Count 3 gives indexes 0 to 2 and Count 0 gives an empty
        ' array; Preserve keeps the bitmaps in slots that still fit and drops those past the new
        ' end.
        ReDim Preserve Images(Count - 1)
        Return Images
    End Function

    Public Function ReadTxtFile(ByVal TxtFilename As String) As String
        If File.Exists(TxtFilename) Then
            ' From here a read or decoding error is skipped, leaving the return value at its
            ' default Nothing rather than String.Empty.
            On Error Resume Next
            ReadTxtFile = File.ReadAllText(TxtFilename, GetEncoding(TxtFilename))
        Else
            ReadTxtFile = String.Empty
        End If
    End Function
    ''' <summary>
    ''' Aspose 图片转为指定位数彩色 缩小图案色彩
    ''' </summary>
    ''' <param name="sFile"></param>
    ''' <param name="OutFile"></param>
    ''' <param name="ColorBit"></param>
    ''' <returns></returns>
    Public Function AsposeConvertBitsImage(ByVal sFile As String, ByVal OutFile As String, ByRef ColorBit As Integer) As Boolean

    End Function

    Private Function GetColorTable(ByVal bitmap As Bitmap) As Color()
        Dim colors As Color() = bitmap.Palette.Entries
        Return colors
    End Function

    Private Sub SetColorTable(ByRef colors As Color(), ByVal newColors As List(Of Color))
        ' Overwrites each slot of colors in place; when newColors is shorter, its last colour
        ' fills the rest, so 4 slots and 2 new colours give n0, n1, n1, n1. newColors must hold at
        ' least one entry, otherwise index -1 is read.
        For i As Integer = 0 To colors.Length - 1
            colors(i) = newColors(Math.Min(newColors.Count - 1, i))
        Next
    End Sub

    Private Function ConvertTo16BitImage(ByVal sourceImagePath As String, Optional ByRef sourceBitmap As Bitmap = Nothing) As Bitmap

        ' A bitmap passed in by the caller wins over the path; the path is loaded only when no
        ' bitmap was given and the path is not empty.
        If sourceBitmap Is Nothing And sourceImagePath <> "" Then
            sourceBitmap = System.Drawing.Image.FromFile(sourceImagePath)
        End If

        ' Output is RGB555: five bits per channel and no alpha.
        Dim ret As New Bitmap(sourceBitmap.Width, sourceBitmap.Height, PixelFormat.Format16bppRgb555)

        For j As Integer = 0 To sourceBitmap.Height - 1
            For k As Integer = 0 To sourceBitmap.Width - 1
                Dim i As Color = sourceBitmap.GetPixel(k, j)
                ' Each 8-bit channel is scaled to 0..31 with rounding and shifted into its 555
                ' position; the largest value, 31 << 10 = 31744, still fits a Short. For R = 200:
                ' (200*31+127)/255 = 24.8, CShort rounds it to 25, and the shift gives 25600.
                Dim r As Short = CShort((CInt(i.R) * 31 + 127) / 255) << 10
                Dim g As Short = CShort((CInt(i.G) * 31 + 127) / 255) << 5
                Dim b As Short = CShort((CInt(i.B) * 31 + 127) / 255)
                ' Shifts each channel back down and widens 0..31 to 0..255 with integer division,
                ' so R = 200 comes back as 25*255\31 = 205; alpha is fixed at 255.
                ret.SetPixel(k, j, Color.FromArgb(255, (r >> 10) * 255 \ 31, (g >> 5) * 255 \ 31, b * 255 \ 31))
            Next
        Next

        ' The source is disposed even when the caller supplied it, so the caller must not use that
        ' bitmap afterwards.
        sourceBitmap.Dispose()
        Return ret
    End Function
    ''' <summary>
    ''' 转换图片为24 或更多位数彩色
    ''' </summary>
    ''' <param name="sourceImagePath">源图片路径</param>
    ''' <param name="sourceBitmap">可选参数: 原始Bitmap 的值</param>
    ''' <returns></returns>
    Private Function ConvertTo24OrAboveBitImage(ByVal sourceImagePath As String, Optional ByRef sourceBitmap As Bitmap = Nothing, Optional ByVal Bit As Integer = 24) As Bitmap
        If sourceBitmap Is Nothing And sourceImagePath <> "" Then
            sourceBitmap = System.Drawing.Image.FromFile(sourceImagePath)
        End If
        Dim ret As Bitmap
        ' Bit must be 24, 32, 48 or 64; any other value leaves ret as Nothing, and
        ' Graphics.FromImage then fails.
        If Bit = 32 Then
            ret = New Bitmap(sourceBitmap.Width, sourceBitmap.Height, PixelFormat.Format32bppArgb)
        ElseIf Bit = 24 Then
            ret = New Bitmap(sourceBitmap.Width, sourceBitmap.Height, PixelFormat.Format24bppRgb)
        ElseIf Bit = 48 Then
            ret = New Bitmap(sourceBitmap.Width, sourceBitmap.Height, PixelFormat.Format48bppRgb)
        ElseIf Bit = 64 Then
            ret = New Bitmap(sourceBitmap.Width, sourceBitmap.Height, PixelFormat.Format64bppArgb)
        End If

        Using g As Graphics = Graphics.FromImage(ret)
            ' Draws at the source's own pixel size without scaling, so GDI+ converts the pixels
            ' into ret's format.
            g.DrawImageUnscaledAndClipped(sourceBitmap, New Rectangle(0, 0, sourceBitmap.Width, sourceBitmap.Height))
        End Using

        ' Because sourceBitmap is ByRef, setting it to Nothing also clears the caller's variable
        ' after disposal.
        sourceBitmap.Dispose()
        sourceBitmap = Nothing
        Return ret
    End Function
    ''' <summary>
    ''' 转换 PSD图片颜色位数
    ''' </summary>
    ''' <param name="sFile"></param>
    ''' <param name="OutFile"></param>
    ''' <param name="LicenseFile"></param>
    ''' <param name="NewColorBit">转为颜色位数 可选8,16,24,32,48,64,96,128</param>
    ''' <returns></returns>
    Public Function ConverToBitByAsposePSDAndImage(ByVal sFile As String, ByVal OutFile As String, ByVal LicenseFile As String,
                                                   Optional ByVal NewColorBit As Integer = 16, Optional ByVal Quality As Integer = 80,
                                                   Optional ByVal ToGray As Boolean = False, Optional ByVal NoTip As Boolean = False) As Boolean
        ' Lower-cased once so that the extension tests below ignore case.
        Dim ext As String = System.IO.Path.GetExtension(sFile).ToLower
        If ext = ".psd" Or 1 Then
            Dim psdlicense As New Aspose.PSD.License
            ' The Aspose.PSD licence is applied from LicenseFile on every call, before any PSD
            ' object is created.
            psdlicense.SetLicense(LicenseFile)
            Dim ImgOpt As New Aspose.PSD.ImageOptions.PsdOptions
            Dim psdObj As Aspose.PSD.FileFormats.Psd.PsdImage
            ' ToGray switches the PSD save options to grayscale, and ChannelBitsCount carries the
            ' requested depth; both reach only the .psd output, because the other formats build
            ' their own options.
            If ToGray Then ImgOpt.ColorMode = Aspose.PSD.FileFormats.Psd.ColorModes.Grayscale
            ImgOpt.ChannelBitsCount = NewColorBit
            Dim Layer As Aspose.PSD.FileFormats.Psd.Layers.Layer
            Dim psdStream As System.IO.FileStream
            ' A .psd input is loaded directly. Any other input is opened as a stream, wrapped as a
            ' single Layer and placed in a new PsdImage of that layer's width and height, so the
            ' save code below treats both inputs the same way.
            If ext = ".psd" Then
                psdObj = Aspose.PSD.Image.Load(sFile)
            Else
                psdStream = New System.IO.FileStream(sFile, IO.FileMode.Open)
                Layer = New Aspose.PSD.FileFormats.Psd.Layers.Layer(psdStream)
                Dim w As Integer = Layer.Width
                Dim h As Integer = Layer.Height
                psdObj = New Aspose.PSD.FileFormats.Psd.PsdImage(w, h)
                Dim alayer As New List(Of Aspose.PSD.FileFormats.Psd.Layers.Layer)
                alayer.Add(Layer)
                psdObj.Layers = alayer.ToArray
            End If
            ' ext is reused for the output extension, which selects the save options.
            ext = System.IO.Path.GetExtension(OutFile).ToLower
            ' Each pass saves once. On error 61, VB's disk-full error, a Retry/Cancel box appears:
            ' Retry loops to save again, and Cancel sets NoTip and stops. Success or any other
            ' error ends the loop at once.
            Do
                If ext = ".psd" Then
                    ' Running On Error Resume Next on each pass also clears Err, so a retried save
                    ' that succeeds leaves Err.Number at 0.
                    On Error Resume Next
                    psdObj.Save(OutFile, ImgOpt)
                ElseIf ext = ".png" Then
                    Dim PngOpt As New Aspose.PSD.ImageOptions.PngOptions
                    ' PNG colour type follows the requested depth: 16 or more gives truecolour
                    ' with alpha, 8 gives grayscale with alpha, and other smaller values give
                    ' indexed colour.
                    If NewColorBit >= 16 Then
                        PngOpt.ColorType = Aspose.PSD.FileFormats.Png.PngColorType.TruecolorWithAlpha
                    Else
                        If NewColorBit = 8 Then
                            PngOpt.ColorType = Aspose.PSD.FileFormats.Png.PngColorType.GrayscaleWithAlpha
                        Else
                            PngOpt.ColorType = Aspose.PSD.FileFormats.Png.PngColorType.IndexedColor
                        End If
                    End If
                    ' Per-sample depth: 48 or more maps to 16, 16 up to 47 maps to 8, and smaller
                    ' values pass through, so 32 gives 8, 64 gives 16 and 4 gives 4.
                    PngOpt.BitDepth = If(NewColorBit >= 16, If(NewColorBit >= 48, 16, 8), NewColorBit)
                    On Error Resume Next
                    psdObj.Save(OutFile, PngOpt)

                ElseIf ext.Contains(".jp") Then
                    Dim jPgopt As New Aspose.PSD.ImageOptions.JpegOptions
                    ' JPEG is capped at 8 bits per channel, so a request of 16 or 24 is saved with
                    ' 8.
                    jPgopt.BitsPerChannel = Math.Min(NewColorBit, 8)

                    jPgopt.Quality = Quality
                    On Error Resume Next
                    psdObj.Save(OutFile, jPgopt)

                ElseIf ext.Contains(".gif") Then
                    Dim gifOpt As New Aspose.PSD.ImageOptions.GifOptions
                    gifOpt.BackgroundColorIndex = NewColorBit
                    On Error Resume Next
                    psdObj.Save(OutFile, gifOpt)

                ElseIf ext.Contains(".bmp") Or 1 Then
                    Dim bmpOpt As New Aspose.PSD.ImageOptions.BmpOptions
                    ' BMP takes the requested value directly as bits per pixel.
                    bmpOpt.BitsPerPixel = NewColorBit
                    On Error Resume Next
                    psdObj.Save(OutFile, bmpOpt)

                End If
                If Err.Number = 61 Then
                    ' The prompt names the drive by taking the first character of OutFile, for
                    ' example C for C:\out.png.
                    If MsgBox(OutFile.Substring(0, 1) + "盘空间不足，请释放磁盘空间之后重试保存！",
                          MsgBoxStyle.Exclamation Or MsgBoxStyle.RetryCancel, "消息") = MsgBoxResult.Cancel Then
                        NoTip = True
                        Exit Do
                    End If
                Else
                    Exit Do
                End If
            Loop While Err.Number = 61 And NoTip = False
            ' True only when the last save left no error, so a cancelled disk-full prompt returns
            ' False.
            ConverToBitByAsposePSDAndImage = (Err.Number = 0)
            psdObj.Dispose()

            psdStream.Dispose()
            psdStream = Nothing
        Else
            Dim asloadlicnse As New Aspose.Imaging.License
            asloadlicnse.SetLicense(LicenseFile)
            Using AIm As Aspose.Imaging.RasterImage = Aspose.Imaging.Image.Load(sFile)
                Dim PngOpt As New Aspose.Imaging.ImageOptions.PngOptions
                PngOpt.ColorType = Aspose.Imaging.FileFormats.Png.PngColorType.TruecolorWithAlpha
                PngOpt.BitDepth = NewColorBit
                AIm.Save(OutFile, PngOpt)
            End Using
            ConverToBitByAsposePSDAndImage = True
        End If

    End Function
    ''' <summary>
    ''' 设置图片颜色位数
    ''' </summary>
    ''' <param name="sFile">源图片</param>
    ''' <param name="OutFile">输出文件路径,为空时只能获得原图片颜色位数</param>
    ''' <param name="MyColorBit">预期颜色位数 为1 Bit黑白图，4Bit 16色彩图 可选8,16,24,32,48,64,96,128</param>
    ''' <param name="Quality">可选参数:文件质量，默认80</param>
    ''' <param name="ToGray">可选参数:转为灰度，默认否</param>
    ''' <param name="NoTip">可选参数:不再提示，默认否</param>
    ''' <param name="OverWr"></param>
    ''' <param name="MyImageBit">返回源图片的色彩位数</param>
    ''' <returns></returns>
    Public Function MySetGetImgBit(ByVal sFile As String, ByVal OutFile As String, ByVal MyColorBit As Integer,
                                   Optional Quality As Integer = 80, Optional ByRef NoTip As Boolean = False,
                                   Optional ByVal ToGray As Boolean = False, Optional ByVal OverWr As Boolean = False, Optional ByRef MyImageBit As Integer = 24) As Boolean
        ' Loads through GDI+ to read the source format; this bitmap is then reused as the
        ' conversion source.
        Dim bmpimg As New Bitmap(sFile)
        ' The PixelFormat enum value is stored first and then mapped to a bit count; any format
        ' missing from the cases leaves the raw enum value in MyImageBit.
        MyImageBit = bmpimg.PixelFormat
        Select Case MyImageBit
            Case PixelFormat.Format16bppRgb555, PixelFormat.Format16bppRgb565, PixelFormat.Format16bppArgb1555, PixelFormat.Format16bppGrayScale
                MyImageBit = 16
            Case PixelFormat.Format1bppIndexed
                MyImageBit = 1
            Case PixelFormat.Format24bppRgb
                MyImageBit = 24
            Case PixelFormat.Format32bppRgb, PixelFormat.Format32bppPArgb, PixelFormat.Format32bppArgb
                MyImageBit = 32
            Case PixelFormat.Format48bppRgb
                MyImageBit = 48
            Case PixelFormat.Format4bppIndexed
                MyImageBit = 4
            Case PixelFormat.Format64bppPArgb, PixelFormat.Format64bppArgb
                MyImageBit = 64
            Case PixelFormat.Format8bppIndexed
                MyImageBit = 8
        End Select
        Dim Img As Bitmap
        Dim MyWidth As Integer
        Dim MyHeight As Integer
        MyWidth = bmpimg.Width
        MyHeight = bmpimg.Height
        ' An empty OutFile skips conversion, so the call only reports MyImageBit and returns
        ' False.
        If OutFile <> "" Then

            If MyColorBit = 16 Then

                Img = New Bitmap(MyWidth, MyHeight, PixelFormat.Format16bppRgb555)
                Img.Dispose()
                ' ConvertTo16BitImage disposes bmpimg, so this branch does not read it again.
                Img = ConvertTo16BitImage("", bmpimg)

                MySetGetImgBit = SaveImageToFile(Img, OutFile, Quality, NoTip, ToGray, MySetGetImgBit, OverWr, True)
                Img.Dispose()
            ElseIf MyColorBit = 32 Or MyColorBit = 48 Or MyColorBit = 64 Or MyColorBit = 24 Then
                If MyColorBit = 32 Then
                    Img = New Bitmap(MyWidth, MyHeight, PixelFormat.Format32bppArgb)
                ElseIf MyColorBit = 24 Then
                    Img = New Bitmap(MyWidth, MyHeight, PixelFormat.Format24bppRgb)
                ElseIf MyColorBit = 48 Then
                    Img = New Bitmap(MyWidth, MyHeight, PixelFormat.Format48bppRgb)
                ElseIf MyColorBit = 64 Then
                    Img = New Bitmap(MyWidth, MyHeight, PixelFormat.Format64bppArgb)
                End If
                Img.Dispose()
                ' This call disposes bmpimg and, through the ByRef parameter, sets it to Nothing.
                Img = ConvertTo24OrAboveBitImage("", bmpimg, MyColorBit)
                MySetGetImgBit = SaveImageToFile(Img, OutFile, Quality, NoTip, ToGray, MySetGetImgBit, OverWr, True)
                Img.Dispose()
            ElseIf MyColorBit = 8 Then


            ElseIf MyColorBit = 4 Then


            ElseIf MyColorBit = 1 Then


            End If

        End If
        ' Resume Next lets the cleanup below run after the converters have already disposed or
        ' cleared bmpimg; without it, calling Dispose on Nothing would raise an error.
        On Error Resume Next
        bmpimg.Dispose()
        bmpimg = Nothing
    End Function

#End Region

End Class
