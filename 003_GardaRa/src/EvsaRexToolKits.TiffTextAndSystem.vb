' Builds and extends multi-page TIFF pictures, draws styled text onto pictures, measures text,
' chains picture edits, decodes base64 data-URL pictures and reads processor and runtime figures.
' The first CreateTiff gathers pages from an existing output, a folder of pictures or one picture,
' passes them to SaveTiffPage and can flush the open image with SaveAdd. The second overload
' performs only that flush, so pages can be added across calls and the file closed once. Both
' overloads use the AppPath temp file TmpTiff.tiff, which replaces the output only after the
' flush. MulImageOps runs rotate, cut, zoom, overlay, PrintText and SetOpacity in that order on
' one bitmap before SaveImageToFile.
Imports System.Drawing.Bitmap
Imports System.Drawing.Graphics
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Math
Imports System.Drawing.Text
Imports System.Text
Imports Encoder = System.Drawing.Imaging.Encoder
Imports System.Windows.Forms
Imports Gif.Components
Imports System.Drawing.Printing

Partial Public Class EvsaRexToolKits

    ''' <summary>
    ''' 创建、获取彩色TIFF.   Tiff,     InFile为输入文件,如果不为空,就以其为全文件名,否则以 InputFold 为文件筛选条件,
    ''' sOutTiffFile为保存的TIFF的文件名,对于监视文件增量,总为单一的文件名
    ''' ExtType为文件扩展名,【*.*】为所有文件
    ''' CompressMode表示压缩模式【0-4】.
    ''' </summary>
    ''' <param name="Tiff">返回创建的Format类型的TIFF影像,可被轻易载入【Dim OK_Img As Image = Image.FromStream(TiffStreamObj)】</param>
    ''' <param name="InputFold">输入文件所在的文件夹,如果Infile为空,就以此文件夹为对象</param>
    ''' <param name="sOutTiffFile">输出到目标Tif文件名,如果追加模式就是已经存在的待追加的TIFF文件名,否则必须指定输出文件名</param>
    ''' <param name="Infile">输入的图像文件,如果为空,就以InputFold文件夹为对象</param>
    ''' <param name="ExtType">文件夹中的文件的类型,【*.*】为所有文件</param>
    ''' <param name="CompressMode">压缩模式</param>
    ''' <param name="AddMode">添加模式,如果为True,则以Tiff作为前缀追加,否则以Format类型的TIFF图像作为输出</param>
    ''' <param name="NoTip">只要一次弹出无法创建的输出目录,后续不在弹出</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateTiff(ByRef Tiff As Image, ByVal Infile As String, ByVal sOutTiffFile As String, Optional ByRef bitmap As Image = Nothing, Optional ByRef AddMode As Boolean = False, Optional ByVal InputFold As String = "", Optional ByVal IsVLD As Boolean = False, Optional ByVal ExtType As String = "*", Optional ByVal CompressMode As Integer = 0, Optional ByVal SaveMe As Boolean = True, Optional ByRef NoTip As Boolean = False, Optional ByVal ToGray As Boolean = False, Optional ByVal JpegQuality As Integer = 80, Optional ByRef Suc As Boolean = False, Optional DisposeImageObj As Boolean = False, Optional ByVal CompressModeValue As String = "0-None,1-LZW,2-CT3,3-CT4,4-RLE")
        ' iFile is filled by GetFiles and bounds the folder loop: entries 1 to iFile - 1 of
        ' FileArray are added after entry 0.
        Dim iFile As Int64
        Dim iPage As Int64
        Dim FileArray() As String
        Dim ImgInfo As ImageCodecInfo = Nothing
        Dim MyEncoderParameters As EncoderParameters = New EncoderParameters(2)
        Dim TmpFile As String = "" '正常情况不可能为*.tmp
        ' strm holds the PNG copy that Tiff is read from. At most one PNG is written per call,
        ' because each path that writes it either leaves AddMode True or is skipped when AddMode
        ' is already True. It is disposed only after Tiff, since an Image read with FromStream
        ' needs its stream while it lives.
        Dim strm As New IO.MemoryStream
        Dim IconImage As Bitmap = Nothing

        ' The temp files TmpTiff.tiff and ToGray.bmp go beside the executable when AppPath has not
        ' been set.
        If AppPath = "" Then AppPath = System.IO.Path.GetDirectoryName(Application.ExecutablePath)


        ' Save the bitmap as a Tiff file.
        If CompressMode = 0 Then
            ' CompressMode picks the TIFF compression: 0 none, 1 LZW, 2 CCITT3, 3 CCITT4, 4 RLE;
            ' any other value leaves Param(0) unset.
            MyEncoderParameters.Param(0) = New EncoderParameter(Encoder.Compression, EncoderValue.CompressionNone)
        ElseIf CompressMode = 1 Then
            MyEncoderParameters.Param(0) = New EncoderParameter(Encoder.Compression, EncoderValue.CompressionLZW)
        ElseIf CompressMode = 2 Then
            MyEncoderParameters.Param(0) = New EncoderParameter(Encoder.Compression, EncoderValue.CompressionCCITT3)
        ElseIf CompressMode = 3 Then
            MyEncoderParameters.Param(0) = New EncoderParameter(Encoder.Compression, EncoderValue.CompressionCCITT4)
        ElseIf CompressMode = 4 Then
            MyEncoderParameters.Param(0) = New EncoderParameter(Encoder.Compression, EncoderValue.CompressionRle)
        End If
        ImgInfo = GetEncoderInfo("image/tiff")
        ' The first save flag marks a multi-frame file; it is swapped to FrameDimensionPage before
        ' each later page is added.
        MyEncoderParameters.Param(1) = New EncoderParameter(Encoder.SaveFlag, EncoderValue.MultiFrame)

        ' A Tiff passed in is taken as an open multi-frame image, so the pictures of this call are
        ' appended to it instead of starting a new file.
        If Not Tiff Is Nothing Then
            AddMode = True
        End If

        ' An existing output is rebuilt only when not appending: its first frame starts a new file
        ' at TmpFile and its other frames follow. For a 3-page file, page 0 comes from the PNG
        ' copy and pages 1 and 2 come from the loop.
        If Dir(sOutTiffFile) <> "" And AddMode = False Then
            Dim PageTotal As Integer = GetTiffFrames(sOutTiffFile)
            ' Save the first frame.
            TmpFile = AppPath & "/TmpTiff.tiff"

            ' Image.FromFile shows the first frame, so the PNG copy below holds page 0 only.
            Dim tmpBtm As Bitmap = Image.FromFile(sOutTiffFile)

            tmpBtm.Save(strm, System.Drawing.Imaging.ImageFormat.Png) ' PNG: libgdiplus writes no indexed or multi-page picture as TIFF

            Tiff = Image.FromStream(strm)
            SaveTiffPage(Tiff, Tiff, CompressMode, TmpFile)
            tmpBtm.Dispose()
            tmpBtm = Nothing


            AddMode = True

            ' The loop starts at 1 because page 0 was written above; a single-page file skips it.
            For iPage = 1 To PageTotal - 1 '已有的时候包括其第一页
                IconImage = GetSaveCurrentTifFrame(sOutTiffFile, iPage, "", "", PageTotal, False, IconImage, "jpg", JpegQuality, NoTip, ToGray)
                MyEncoderParameters.Param(1) = New EncoderParameter(Encoder.SaveFlag, EncoderValue.FrameDimensionPage)
                ' Gray conversion goes through one shared path: the page is written to ToGray.bmp,
                ' released, converted in place by BmpToJpg at quality 98, then read back.
                If ToGray Then
                    IconImage.Save(AppPath & "/ToGray.bmp")
                    IconImage.Dispose()
                    IconImage = Nothing
                    Dim [oF] As String = AppPath & "/ToGray.bmp"
                    Dim nF As String = AppPath & "/ToGray.bmp"
                    BmpToJpg([oF], nF, 98, True)
                    IconImage = Image.FromFile(AppPath & "/ToGray.bmp")
                End If

                SaveTiffPage(Tiff, IconImage, CompressMode)
                ' ProgInfos reports progress as page/total, e.g. 2/5; DoEvents lets the window
                ' process its messages between pages.
                ProgInfos = iPage & "/" & PageTotal
                IconImage.Dispose()
                IconImage = Nothing
                Application.DoEvents()
            Next

        End If

        If InputFold <> "" Then '多个文件
            ' FileArray(0) becomes the first page; the files are expected to share one picture
            ' type.
            FileArray = GetFiles(InputFold, iFile, ExtType, False)  '必须保证为同一类型的图像
            ' From here to the end of the function runtime errors are passed over, so a file that
            ' fails to load or save does not stop the loop.
            On Error Resume Next
            ' An empty first entry means there is no input, and the function returns Nothing
            ' without writing.
            If FileArray(0) = "" Then Return Nothing

            bitmap = Image.FromFile(FileArray(0))
            If ToGray Then
                bitmap.Save(AppPath & "/ToGray.bmp")
                bitmap.Dispose()
                bitmap = Nothing
                Dim nF As String = AppPath & "/ToGray.bmp"
                Dim [oF] As String = AppPath & "/ToGray.bmp"
                BmpToJpg([oF], nF, 98, True)
                bitmap = Image.FromFile(AppPath & "/ToGray.bmp")
            End If

            ' When appending, the first file becomes the next page of Tiff; otherwise it starts a
            ' new TIFF at sOutTiffFile through a PNG copy.
            If AddMode Then
                MyEncoderParameters.Param(1) = New EncoderParameter(Encoder.SaveFlag, EncoderValue.FrameDimensionPage)
                SaveTiffPage(Tiff, bitmap, CompressMode)
            Else
                bitmap.Save(strm, System.Drawing.Imaging.ImageFormat.Png) ' PNG: libgdiplus writes no indexed or multi-page picture as TIFF
                Tiff = Image.FromStream(strm)
                SaveTiffPage(Tiff, Tiff, CompressMode, sOutTiffFile)
            End If

            '从2开始,前面已经处理了第一个文件
            For iNum As Int64 = 1 To iFile - 1
                ' Entries after the first are added one by one, and each one added is deleted from
                ' the folder afterwards.
                IconImage = Image.FromFile(FileArray(iNum))
                MyEncoderParameters.Param(1) = New EncoderParameter(Encoder.SaveFlag, EncoderValue.FrameDimensionPage)
                If ToGray Then
                    IconImage.Save(AppPath & "/ToGray.bmp")
                    IconImage.Dispose()
                    IconImage = Nothing
                    Dim [oF] As String = AppPath & "/ToGray.bmp"
                    Dim nF As String = AppPath & "/ToGray.bmp"
                    BmpToJpg([oF], nF, 98, True)
                    IconImage = Image.FromFile(AppPath & "/ToGray.bmp")
                End If

                On Error Resume Next
                SaveTiffPage(Tiff, IconImage, CompressMode)
                ProgInfos = iNum & "/" & iFile
                On Error Resume Next
                ' Only files added in this loop are deleted; FileArray(0) is released below but
                ' kept on disk.
                Kill(FileArray(iNum))
                IconImage.Dispose()
                IconImage = Nothing
                Application.DoEvents()
                ' Unless IsVLD is set, the loop stops after entry 10, so one call takes at most 11
                ' files (entries 0 to 10) and the rest stay in the folder for a later call.
                If Not IsVLD And (iNum >= 10) Then Exit For
            Next
            bitmap.Dispose()
            bitmap = Nothing
        Else
            ' With an empty Infile the bitmap passed in by the caller is used, so one of the two
            ' must be supplied.
            If Infile <> "" Then bitmap = Image.FromFile(Infile)

            If ToGray Then
                bitmap.Save(AppPath & "/ToGray.bmp")
                bitmap.Dispose()
                bitmap = Nothing
                Dim nF As String = AppPath & "/ToGray.bmp"
                Dim [oF] As String = AppPath & "/ToGray.bmp"
                BmpToJpg([oF], nF, 98, True)
                bitmap = Image.FromFile(AppPath & "/ToGray.bmp")
            End If

            If AddMode Then
                MyEncoderParameters.Param(1) = New EncoderParameter(Encoder.SaveFlag, EncoderValue.FrameDimensionPage)
                SaveTiffPage(Tiff, bitmap, CompressMode)
            Else
                bitmap.Save(strm, System.Drawing.Imaging.ImageFormat.Png) ' PNG: libgdiplus writes no indexed or multi-page picture as TIFF
                Tiff = Image.FromStream(strm)
                SaveTiffPage(Tiff, Tiff, CompressMode, sOutTiffFile)
                ' AddMode goes back to the caller as True, so a later call with the same variables
                ' appends instead of rebuilding.
                AddMode = True
            End If
            bitmap.Dispose()
            bitmap = Nothing

        End If

        ' With SaveMe False and no existing folder the image stays open in Tiff, so later calls
        ' can add pages and the second overload can flush it.
        If SaveMe Or (Dir(InputFold, FileAttribute.Directory) <> "" And InputFold <> "") Then
            Dim InParams As New EncoderParameters(1)
            ' The first character of sOutTiffFile is taken as the drive letter shown in the
            ' disk-full report.
            Dim DrvLabel As String = sOutTiffFile.Substring(0, 1)
            InParams.Param(0) = New EncoderParameter(Encoder.SaveFlag, EncoderValue.Flush)
            ' Error 61 is the Visual Basic disk-full error: the flush is retried after each report
            ' until it succeeds, the report returns True, or NoTip is found True.
            Do
                On Error Resume Next
                Tiff.SaveAdd(InParams)
                If Err.Number = 61 And NoTip = False Then
                    If ShowDiskFullReport(DrvLabel, NoTip) Then Exit Do
                End If
            Loop While Err.Number = 61 And NoTip = False '表示目录改变
            ' A file rebuilt by an earlier call was written under the temp name that Tiff carries.
            If CStr(Tiff.Tag) = AppPath & "/TmpTiff.tiff" Then TmpFile = CStr(Tiff.Tag)
            Tiff.Dispose()
            Tiff = Nothing
            strm.Dispose()
            strm = Nothing
            ' TmpFile is set only when an existing file was rebuilt, in this call or an earlier
            ' one, and it replaces the output only after the flush.
            If Not TmpFile = "" Then
                On Error Resume Next '不存在则报错
                ' FileCopy overwrites any earlier sOutTiffFile, and the temp file is then removed;
                ' errors from both are passed over.
                FileCopy(TmpFile, sOutTiffFile)
                On Error Resume Next
                Kill(TmpFile)
            End If
        End If


    End Function

    ''' <summary>
    ''' 本函数用于保存从某个DataView中获取的image对象,而你无法保存此对象中的第一个TIFF,
    ''' 因为你可能必须保证无论传入的image是单帧还是多帧,都能进入到有效的流程
    ''' </summary>
    ''' <param name="Tiff">表示待保存的Tiff对象,一般为远程方发送过来的多帧图像文件,它处于载入状态</param>
    ''' <param name="SavePath">保存此对象中的第几帧的文件名【必须为绝对目录】</param>
    ''' <param name="NoTip">不再提示是否因为磁盘已满或者其它原因无法创建文件,否则每次添加TIFF文件都可能重复提示——一是从源列表中,二是目标列表</param>
    ''' <returns>返回假,表示错误发生,返回真,表示处理成功,但是仍不能保证已经创建了置顶名称的文件,这只是表明已经通过了这个动态库</returns>
    ''' <remarks></remarks>
    Public Function CreateTiff(ByRef Tiff As Image, ByVal SavePath As String, Optional ByRef NoTip As Boolean = False) As Boolean

        ' This overload only flushes an already-open multi-frame image. SavePath supplies the
        ' drive letter for the disk-full report, and the output that a rebuilt file replaces.
        If Tiff Is Nothing Then Return False
        Dim InParams As New EncoderParameters(1)
        Dim DrvLabel As String = SavePath.Substring(0, 1)
        InParams.Param(0) = New EncoderParameter(Encoder.SaveFlag, EncoderValue.Flush)

        ' The same retry as the first overload: error 61 re-runs the flush until
        ' ShowDiskFullReport returns True or NoTip is True.
        Do
            On Error Resume Next
            Tiff.SaveAdd(InParams)
            If Err.Number = 61 And NoTip = False Then
                If ShowDiskFullReport(DrvLabel, NoTip) Then Exit Do
            End If
        Loop While Err.Number = 61 And NoTip = False '表示目录改变
        ' An existing file rebuilt by the first call was written under the temp name.
        If CStr(Tiff.Tag) = AppPath & "/TmpTiff.tiff" Then FileCopy(CStr(Tiff.Tag), SavePath) : Kill(CStr(Tiff.Tag))

        ' On Error Resume Next stays in force after the flush, so True comes back whenever Tiff
        ' was not Nothing; it says the flush was attempted, not that the file exists.
        Return True

    End Function

    ''' <summary>
    ''' Measures Text in FontName at FontSize points on a Graphics made from BackImg or, when none
    ''' is given, from the picture at BackPic; the size comes back through TextW and TextH and as a
    ''' string.
    ''' </summary>
    Public Function GetTextSize(ByVal BackPic As String, ByVal Text As String, ByVal FontName As String, ByVal FontSize As Integer, ByVal FontBold As Boolean, ByVal FontItalic As Boolean, ByVal FontUnderline As Boolean, ByVal FontStrikethru As Boolean, ByRef TextW As Integer, ByRef TextH As Integer, Optional ByVal BackImg As Bitmap = Nothing) As String

        Dim myFontStyle As FontStyle = New FontStyle
        ' Each Boolean adds one style flag with Or, so any mix of bold, italic, underline and
        ' strikeout can be combined; all False gives Regular.
        If FontBold Then myFontStyle = myFontStyle Or FontStyle.Bold
        If FontItalic Then myFontStyle = myFontStyle Or FontStyle.Italic
        If FontUnderline Then myFontStyle = myFontStyle Or FontStyle.Underline
        If FontStrikethru Then myFontStyle = myFontStyle Or FontStyle.Strikeout
        '获取绘画实例
        Dim myFont As Font = New Font(FontName, FontSize, myFontStyle) '创建字体样式
        Dim TextLen As SizeF '创建日志文字像素宽度实例
        Dim g As Graphics
        If BackImg Is Nothing Then
            BackImg = Bitmap.FromFile(BackPic)
            g = Graphics.FromImage(BackImg) '创建图片画布
        Else
            g = Graphics.FromImage(BackImg)
        End If
        ' MeasureString works through the picture's Graphics, so the picture's resolution affects
        ' the pixel size of a point-sized font.
        TextLen = g.MeasureString(Text, myFont) '测量出日志文字的像素宽度
        ' The bitmap is disposed once measured, whether it was loaded or passed in, so a caller
        ' must not use the passed bitmap afterwards.
        BackImg.Dispose()
        BackImg = Nothing
        ' The Single sizes are rounded to Integer: 120.6 by 27.2 becomes 121 and 27, and the
        ' returned string is 121*27.
        TextW = TextLen.Width
        TextH = TextLen.Height
        g.Dispose()
        g = Nothing
        Return TextW & "*" & TextH
    End Function

    ''' <summary>
    ''' 获取CPUCores
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCPUCores() As Integer

        ' Environment.ProcessorCount gives the number of logical processors seen by the process,
        ' which can exceed the physical core count.
        Return Environment.ProcessorCount
    End Function

    ''' <summary>
    ''' 获取.NET运行时的版本号
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetOSVersion(ByRef Build As Integer, ByRef MainVersion As Integer, ByRef MajorRevision As Integer, ByVal MinorVersion As Integer, ByVal MinorRevision As Integer, ByRef Revision As Integer) As String

        ' Every figure comes from Environment.Version, the version of the running common language
        ' runtime rather than of the operating system. Only the ByRef parameters Build,
        ' MainVersion, MajorRevision and Revision carry values back; MinorVersion and
        ' MinorRevision are ByVal and change only locally.
        MainVersion = Environment.Version.Major
        MajorRevision = Environment.Version.MajorRevision
        MinorVersion = Environment.Version.Minor
        MinorRevision = Environment.Version.MinorRevision
        Build = Environment.Version.Build
        Revision = Environment.Version.Revision
    End Function

    ''' <summary>
    ''' Draws Text onto BackImg, or onto a copy of PicFile when none is given, at x, y with optional
    ''' back fill, border box, rotation and hollow or outlined lettering, then saves the result to
    ''' SavePath or returns it. When BackImg is given and the picture is not enlarged, the caller's
    ''' bitmap itself is drawn on and, with a SavePath, disposed.
    ''' </summary>
    Public Function PrintText(ByVal PicFile As String, ByVal Text As String, ByVal x As Integer, ByVal y As Integer, ByVal FontName As String, ByVal FontSize As Integer, ByVal Red As Integer, ByVal Green As Integer, ByVal Blue As Integer, ByVal Alpha As Integer, ByVal IsCutOut As Boolean, ByVal FontBold As Boolean, ByVal FontItalic As Boolean, ByVal FontUnderline As Boolean, ByVal FontStrikethru As Boolean, ByVal FontBorderWidth As Integer, ByVal BoardRed As Integer, ByVal BoardGreen As Integer, ByVal BoardBlue As Integer, ByVal BoardAlpha As Integer, ByVal AddBackColor As Boolean, ByVal BackColorAlpha As Integer, ByVal BRed As Integer, ByVal BGreen As Integer, ByVal BBlue As Integer, ByVal RotateAngle As Single, Optional ByRef BackImg As Bitmap = Nothing, Optional ByRef NoTip As Boolean = True, Optional ByVal SavePath As String = "", Optional ByVal ZimuCenter As Boolean = False, Optional ByVal IsKLOkText As Boolean = False, Optional ByVal SpreadMulWater As Boolean = False, Optional ByVal AlphaValue As String = "0-255", Optional ByVal AngleTip As String = "正值顺时针，负值逆时针", Optional ByVal JpegQuality As Integer = 80, Optional ByVal ToGray As Boolean = False) As Bitmap
        '图像旋转是以坐标原点为轴的，改变坐标的起始位置即可: 即平移原点后再旋转

        Dim NewColor As Color = Color.FromArgb(Alpha, Red, Green, Blue)
        ' IsKLOkText forces opaque white lettering; in this mode the back fill and border are
        ' skipped below, and the text gets a white fill with a blue outline.
        If IsKLOkText Then
            Alpha = 255
            BoardAlpha = 255
            BackColorAlpha = 255
            NewColor = Color.White
            Red = 255
            Green = 255
            Blue = 255
        End If

        Dim ImagWidth As Integer
        Dim ImagHeight As Integer
        Dim ResetImg As Boolean = Nothing
        Dim scale As Single

        Dim NewBorderColor As Color = Color.FromArgb(BoardAlpha, BoardRed, BoardGreen, BoardBlue)
        Dim NewBackColor As Color = Color.FromArgb(BackColorAlpha, BRed, BGreen, BBlue)
        ' Cut-out text is enlarged by 1.383 and rounded, since FontSize is Integer: 20 becomes
        ' 27.66, stored as 28.
        If IsCutOut Then FontSize = FontSize * 1.383
        Dim g As Graphics
        Dim nFont As FontStyle = New FontStyle
        Dim myFont As Font
        Dim myBrush As Brush
        Dim NewWaterWidth As Integer, NewWaterHeight As Integer
        Dim TmpImgObj As Image
        Dim TmpBackImg As Bitmap


        '新方法打图
        If BackImg IsNot Nothing Then
            TmpBackImg = BackImg
        Else
            TmpImgObj = Image.FromFile(PicFile)
            ' Drawing works on a clone; the loaded image is disposed at once.
            TmpBackImg = TmpImgObj.Clone
            TmpImgObj.Dispose()
            TmpImgObj = Nothing
        End If


        '目标背景图像
        ImagWidth = TmpBackImg.Width
        ImagHeight = TmpBackImg.Height
        Dim OldWidth = ImagWidth
        ' scale keeps the width-to-height ratio, so an enlarged picture keeps its shape.
        scale = ImagWidth / ImagHeight
        g = Graphics.FromImage(TmpBackImg)

        g.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.GammaCorrected

        nFont = New FontStyle
        If FontBold Then nFont = nFont Or FontStyle.Bold
        If FontItalic Then nFont = nFont Or FontStyle.Italic
        If FontUnderline Then nFont = nFont Or FontStyle.Underline
        If FontStrikethru Then nFont = nFont Or FontStyle.Strikeout
        myFont = New Font(FontName, FontSize, nFont)

        myBrush = New SolidBrush(NewColor) '新方法到此


        g.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.GammaCorrected
        Dim TextLen As SizeF
        TextLen = g.MeasureString(Text, myFont) '测量出日志文字的像素宽度
        NewWaterWidth = TextLen.Width

        ' When the measured text is wider than the picture, the picture is enlarged to the text
        ' width. For a 400 by 300 picture and text 600 wide, scale is 1.333, the new size is 600
        ' by 450, and scale becomes 400 / 600 = 0.667, the ratio passed to ZoomImg after drawing.
        If NewWaterWidth > ImagWidth Then
            ResetImg = True
            ImagWidth = NewWaterWidth
            ImagHeight = NewWaterWidth / scale
            scale = OldWidth / ImagWidth

            Dim ZoomImage As Image = ZoomImg("", ImagWidth, ImagHeight, 1, 255,
              TmpBackImg, "", False, 80, False, False, False, False)

            TmpBackImg = ZoomImage
            ' The text is drawn on the enlarged picture.
            g.Dispose() : g = Graphics.FromImage(TmpBackImg)
            g.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.GammaCorrected
        End If

        NewWaterHeight = TextLen.Height * 0.9 '行距过大，导致矩形框也过大

        ' Cut-out boxes are made smaller: 0.75 of the width and 0.8 of the height.
        If IsCutOut Then
            NewWaterWidth = NewWaterWidth * 0.75
            NewWaterHeight = NewWaterHeight * 0.8
        End If


        '检测是否越界
        If TmpBackImg.Width - x < NewWaterWidth Then NewWaterWidth = TmpBackImg.Width - x
        ' The box is trimmed to end at the picture's right and bottom edges: in an 800 wide
        ' picture with x = 700 and a box 150 wide, the width becomes 100.
        If TmpBackImg.Height - y < NewWaterHeight Then NewWaterHeight = TmpBackImg.Height - y

        ' Centering uses the trimmed width: with 800 and 100, x becomes 350, and y is kept.
        If ZimuCenter Then x = (TmpBackImg.Width - NewWaterWidth) / 2


        If AddBackColor And Not IsKLOkText Then
            Dim BackColor As Brush = New SolidBrush(NewBackColor)
            ' A rotated fill turns by RotateAngle degrees about x, y, the box's top-left corner;
            ' ResetTransform keeps the turn off later drawing.
            If Not RotateAngle = 0.0F Then
                g.TranslateTransform(x, y)
                g.RotateTransform(RotateAngle)
                g.FillRectangle(BackColor, New Rectangle(0, 0, NewWaterWidth, NewWaterHeight))

                g.ResetTransform()
            Else
                Dim rect As New Rectangle(x, y, NewWaterWidth, NewWaterHeight)
                g.FillRectangle(BackColor, rect)
            End If
        End If

        If FontBorderWidth > 0 And Not IsKLOkText Then

            Dim myPen As Pen = New Pen(NewBorderColor)
            myPen.Width = FontBorderWidth

            ' The border lies FontBorderWidth outside the text box on every side: for x = 10, a
            ' box 100 wide and a width of 3, it starts at 7 and is 106 wide.
            Dim FontBorderRect As New Rectangle(x - FontBorderWidth, y - FontBorderWidth, NewWaterWidth + 2 * FontBorderWidth, NewWaterHeight + 2 * FontBorderWidth)

            If Not RotateAngle = 0.0F Then

                g.TranslateTransform(x - FontBorderWidth, y - FontBorderWidth)
                g.RotateTransform(RotateAngle)
                g.DrawRectangle(myPen, New Rectangle(0, 0, NewWaterWidth + 2 * FontBorderWidth, NewWaterHeight + 2 * FontBorderWidth)) '左上角可能会发生不对称，这随机器而异

                g.ResetTransform()

            Else

                g.DrawRectangle(myPen, FontBorderRect)

            End If

        End If


        g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias

        ' Cut-out text is drawn as an outline only, in the text color, leaving the letters hollow;
        ' IsKLOkText fills the path white and outlines it with a 1-pixel blue pen.
        If IsCutOut Or IsKLOkText Then
            If IsKLOkText Then
                ' The text moves left by a fifth of the box height, e.g. 6 pixels for a box 30
                ' high.
                x = x - NewWaterHeight * 0.2 '文字相对于框的分布
            End If
            Dim gp As New System.Drawing.Drawing2D.GraphicsPath()
            gp.AddString(Text, New System.Drawing.FontFamily(FontName), nFont, FontSize, New System.Drawing.Point(x, y), System.Drawing.StringFormat.GenericDefault)


            ' The fill and the outline turn about x, y as the plain text does. The path already
            ' stands at x, y, so it is moved back after the turn.
            If Not RotateAngle = 0.0F Then g.TranslateTransform(x, y) : g.RotateTransform(RotateAngle) : g.TranslateTransform(-x, -y)
            If IsKLOkText Then
                myBrush = New SolidBrush(Color.White)
                g.FillPath(myBrush, gp)
            End If
            Dim pen As Pen
            If IsKLOkText Then
                pen = New System.Drawing.Pen(Color.Blue)
            Else
                pen = New System.Drawing.Pen(NewColor)
            End If
            If IsKLOkText Then pen.Width = 1 '初步获取文字轮廓
            g.DrawPath(pen, gp)
            g.ResetTransform()

        Else

            ' Rotated plain text is drawn at the origin after moving it to x, y, so it turns about
            ' its own top-left point.
            If Not RotateAngle = 0.0F Then
                g.TranslateTransform(x, y)
                g.RotateTransform(RotateAngle)
                g.DrawString(Text, myFont, myBrush, 0, 0)

                g.ResetTransform()
            Else
                g.DrawString(Text, myFont, myBrush, x, y)

            End If
        End If

        ' An enlarged picture is passed back through ZoomImg with scale, the ratio to its first
        ' width, after the text is drawn.
        If ResetImg Then
            Dim NowWater As Image = ZoomImg("", 0, 0, scale, 255, TmpBackImg, "", False,
            80, False, False, False, False)

            TmpBackImg = NowWater

        End If


        ' From here errors are passed over, so a failed save still reaches the disposal and ends
        ' without an exception.
        On Error Resume Next
        g.Dispose()
        g = Nothing

        ' With a SavePath the drawn picture is saved and disposed, and the function returns
        ' Nothing; without one the picture is returned and the caller owns it.
        If Not SavePath = "" Then
            Dim NowWater As Image = TmpBackImg
            SaveImageToFile(NowWater, SavePath, JpegQuality, NoTip, ToGray, False, False, False)
            TmpBackImg = NowWater
            TmpBackImg.Dispose()
            TmpBackImg = Nothing
        Else

            Return TmpBackImg

        End If

    End Function

    ''' <summary>
    ''' 对指定图像进行多个处理，目前支持旋转，这里只是用来测试
    ''' </summary>
    ''' <param name="OutFile">不为空则为保存到某文件，否则赋值到 Image 对象，返回</param>
    ''' <remarks></remarks>
    Public Function MulImageOps(ByVal InputImageFile As String, ByVal OutFile As String, ByRef IsOk As Boolean,
                                ByRef NoTip As Boolean, Optional ByVal RotateOp As Boolean = False, Optional ByVal RotateAngle As Single = Nothing,
                                Optional ByVal CutOp As Boolean = False, Optional ByVal CutX As Integer = Nothing, Optional ByVal CutY As Integer = Nothing, Optional ByVal CutW As Integer = Nothing, Optional ByVal CutH As Integer = Nothing,
                                Optional ByVal ZoomOp As Boolean = False, Optional ByVal ZoomFirstAndCut As Boolean = False, Optional ByVal NewW As Integer = Nothing, Optional ByVal NewH As Integer = Nothing,
                                Optional ByVal Overlay As Boolean = False, Optional ByVal OverLayForFile As String = "", Optional ByVal OverLayX As Integer = Nothing, Optional ByVal OverLayY As Integer = Nothing, Optional ByVal OverLayW As Integer = Nothing, Optional ByVal OverLayH As Integer = Nothing, Optional ByVal ZoomForFirst As Boolean = True, Optional ByVal ForOpacity As Single = 1, Optional ByVal OverLayMode As Integer = Nothing,
                                Optional ByVal PrntText As String = "", Optional ByVal Tx As Integer = Nothing, Optional ByVal Ty As Integer = Nothing, Optional ByVal Fontname As String = "微软雅黑", Optional ByVal Fontsize As Single = 40, Optional ByVal FontColorRed As Byte = Nothing, Optional ByVal FontColorGreen As Byte = Nothing, Optional ByVal FontColorBlue As Byte = Nothing, Optional ByVal FontAlpha As Single = 255, Optional ByVal FontAngle As Single = Nothing, Optional ByVal FontBold As Boolean = False, Optional ByVal FontItalic As Boolean = False, Optional ByVal FontUnderline As Boolean = False, Optional ByVal FontStrikethru As Boolean = False, Optional ByVal FontBoard As Integer = Nothing,
                                Optional ByVal FontBoardColorRed As Byte = 255, Optional ByVal FontBoardColorGreen As Byte = Nothing, Optional ByVal FontBoardColorBlue As Byte = Nothing, Optional ByVal IsCutoutText As Boolean = Nothing, Optional ByVal FontBoardAlpha As Single = 255, Optional ByVal AddBackColor As Boolean = Nothing, Optional ByVal BackFillColorAlpha As Single = 255, Optional ByVal BackFillRed As Byte = Nothing, Optional ByVal BackFillGreen As Byte = Nothing, Optional ByVal BackFillBlue As Byte = Nothing, Optional ByVal SetWholeImageOpacity As Single = 255,
                                   Optional ByVal Quality As Integer = 80, Optional ByVal ToGray As Boolean = Nothing, Optional ByVal OverWrite As Boolean = True) As Image
        ' The steps run in a fixed order on one bitmap: rotate, cut, zoom, overlay, text, opacity,
        ' then save. IsOk starts False, and its only later use is being passed to SaveImageToFile.
        IsOk = False '通过此标准判定是否处理出错
        ' Errors are passed over for the whole function; a step that fails leaves WaterImage as
        ' the previous step left it.
        On Error Resume Next
        Dim WaterImage As Bitmap = Image.FromFile(InputImageFile)
        ' A file that cannot be read leaves WaterImage Nothing, and no step runs.
        If WaterImage Is Nothing Then Return Nothing
        If RotateOp Then WaterImage = ImageRotate(WaterImage, RotateAngle)
        If CutOp Then
            ' With ZoomFirstAndCut, ZoomImg runs with NewW and NewH before DrawPicZone gets CutX,
            ' CutY, CutW and CutH, so the cut values apply to the zoomed picture.
            If ZoomFirstAndCut Then WaterImage = ZoomImg("", NewW, NewH, 1, 255, WaterImage, "", False, 80, False, False, False, False)
            WaterImage = DrawPicZone("", CutX, CutY, CutW, CutH, 80, WaterImage, 0, 0, "", False, 255, False, False, False, False, 0)
        End If
        If ZoomOp Then WaterImage = ZoomImg("", NewW, NewH, 1, 255,
                                            WaterImage, "", False, 80, False, False, False, False)
        If Overlay Then
            On Error Resume Next '目前仅支持本身为JPG图像的叠加自身
            ' The overlay is read again from InputImageFile, so the picture is laid over a
            ' processed copy of itself at OverLayX, OverLayY, OverLayW, OverLayH.
            Dim LayWater As Bitmap = Image.FromFile(InputImageFile)
            If Not LayWater Is Nothing Then

                WaterImage = OverlayImgs("", OverLayX, OverLayY, OverLayW, OverLayH, "", WaterImage, LayWater,
                                80, "", ZoomForFirst, ForOpacity, False, False, False, False, False, "0-1")

            End If

        End If

        If Not PrntText = "" Then
            ' PrintText gets WaterImage as its background and an empty SavePath, so it draws on it
            ' and returns it. With the defaults the text is black and opaque, with no border
            ' unless FontBoard is above 0.
            WaterImage = PrintText("", PrntText, Tx, Ty, Fontname, Fontsize, FontColorRed, FontColorGreen, FontColorBlue,
                               FontAlpha, IsCutoutText, FontBold, FontItalic, FontUnderline, FontStrikethru,
                               FontBoard, FontBoardColorRed, FontBoardColorGreen, FontBoardColorBlue, FontBoardAlpha,
                               AddBackColor, BackFillColorAlpha, BackFillRed, BackFillGreen, BackFillBlue, FontAngle, WaterImage,
                               True, "", False, False, False, "0-255", "正值顺时针，负值逆时针", 80, False)
        End If


        ' Opacity is changed only for values below 255, the fully opaque default.
        If SetWholeImageOpacity < 255 Then
            WaterImage = SetOpacity("", WaterImage, SetWholeImageOpacity, "", "", True, "0-255")
        End If


        ' The picture is also returned, so the caller gets it whether or not OutFile was written.
        SaveImageToFile(WaterImage, OutFile, Quality, NoTip, ToGray, IsOk, OverWrite, True)
        Return WaterImage
    End Function

    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="BASE_STR">类字符串：data:image/png;base64, 后跟base4字符串</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BASE64String_TO_IMG(ByVal BASE_STR As String, ByVal SaveToFile As String) As Image

        Try

        ' Everything up to the first comma, such as a data:image/png;base64 prefix, is dropped;
        ' with no comma InStr gives 0 and Mid from 1 keeps the whole string.
        Dim Idx As Integer = InStr(BASE_STR, ",")
        BASE_STR = Mid(BASE_STR, Idx + 1)


        ' Anything after the last "=" is dropped. Data with no padding (3 bytes encode to 4
        ' characters with no "=") is kept whole.
        Idx = InStrRev(BASE_STR, "=")
        If Idx > 0 Then BASE_STR = Left$(BASE_STR, Idx)
        ' An empty remainder returns Nothing before decoding.
        If BASE_STR = Nothing Then
            Return Nothing
        End If
        ' Bad base64 or picture data throws, and the Catch returns Nothing; a failed save also
        ' returns Nothing.
        Dim b As Byte() = Convert.FromBase64String(BASE_STR)
        ' ms is left open because an Image read by FromStream needs its stream while it is used.
        Dim ms As New IO.MemoryStream(b)
        Dim bmp As Image = Image.FromStream(ms)
        ' Save with only a path writes in the decoded picture's own format, whatever the extension
        ' of SaveToFile.
        bmp.Save(SaveToFile)
        Return bmp

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

End Class
