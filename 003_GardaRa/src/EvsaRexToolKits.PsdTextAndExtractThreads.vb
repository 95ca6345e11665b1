' Builds a layered PSD image with Aspose.PSD from a backdrop and one or more foreground images,
' then saves it as PNG, JPEG, GIF, TIFF or BMP. It also rewrites a text file in another encoding,
' detects a text stream's encoding from its byte-order mark, and converts an Excel workbook to
' tab-delimited text, PDF, XLS or XLSX with Aspose.Cells, asking for a password when opening
' fails. Two parameterless routines read their inputs from Thread* members, send a GIF, TIFF or
' PDF file to the matching split or crop routine, and store the outcome in MulDosResult. The save
' steps share one pattern: errors are trapped with On Error Resume Next, runtime error 61 (disk
' full) may be retried through a dialog, NoTip suppresses that dialog, and the Boolean result is
' whether Err.Number ends at zero.
Imports System.IO

Partial Public Class EvsaRexToolKits
#Region " PSD合成"
    '''<summary>
    ''' 使用Aspose.PSD函数库合成图像
    ''' </summary>
    ''' <param name="BackImage">背景图片，请从Psd图像抓取，否则图层信息将不能识别</param>
    ''' <param name="ForeImage">前景图片图片</param>
    ''' <param name="APPPath">预览图Preview.jpg的保存位置</param>
    ''' <param name="LicenseFile">指定License文件名</param>  
    ''' <param name="BlendingMode">混合模式</param>
    ''' <param name="x">前景图像位于背景的X坐标</param>
    ''' <param name="y">前景图像位于背景的Y坐标</param>
    ''' <param name="Opacity">图层不透明度</param>
    ''' <param name="ForelayerNewW">前景图像新宽度,不缩放为0</param>
    ''' <param name="ForelayerNewH">前景图像新高度,不缩放为0</param>
    ''' <param name="RotageAngle">旋转角度</param>
    ''' <param name="PreviewNewW">新宽度（预览时用</param>
    ''' <param name="PreviewNewH">新高度</param>
    ''' <param name="ForeImagesOps">Images的选项:分号分割的|build-in|看《关于前景图集合的说明文件.txt文件》
    ''' ②File|build-in|x|y|透明度|新宽度|新高度|旋转角度
    ''' </param>
    ''' <returns>Bool</returns>
    ''' <remarks>按顺序合成，图层数量会与ForeImages的数量一样，前景图像总是等大接合，请先进行等大处理，使得前景图像等大并接合！顺序叠加多一个图层
    ''' [注] 此函数不检测内存是否不足，对于大图像，请通过设置合适的ForelayerNewW和ForelayerNewH来缩减大小防止内存溢出</remarks>
    Public Function AsposePSDImagesBlending(ByVal BackImage As String,
                                            ByVal ForeImage As String,
                                            ByRef OutFile As String,
                                            ByVal APPPath As String,
                                            ByVal LicenseFile As String,
                                            ByVal BlendingMode As String,
                                            ByVal x As Integer,
                                            ByVal y As Integer,
                                            ByRef NoTip As Boolean,
                                            Optional ByVal Opacity As Single = 255,
                                            Optional ByVal Quality As Integer = 80,
                                            Optional ByVal ForelayerNewW As Integer = 0,
                                            Optional ByVal ForelayerNewH As Integer = 0,
                                            Optional ByVal RotageAngle As Single = 0,
                                            Optional ByVal ForeImagesOps As String = "",
                                            Optional ByVal PreviewNewW As Integer = 0,
                                            Optional ByVal PreviewNewH As Integer = 0) As Boolean
        Dim license1 As Aspose.PSD.License = New Aspose.PSD.License()
        Dim arr() As String
        ' Each line of ForeImagesOps describes one foreground layer as
        ' file|mode|x|y|opacity|width|height|angle. Only the first five fields are read below; the
        ' scaling size and the rotation angle come from the method's parameters for every layer.
        Dim Options() As String = ForeImagesOps.Split(vbCrLf)
        '设置授权
        license1.SetLicense(LicenseFile)
        '设置背景图层
        ' Assigning backdrop to PsdImage variable
        Dim bgStream As New FileStream(BackImage, FileMode.Open)
        ' With no option lines, one record is built from the individual parameters in the same
        ' field order, so the loop below handles both cases the same way.
        If ForeImagesOps <> "" Then
            arr = Options(0).Split("|")
            ForeImage = arr(0).Trim
        Else
            ReDim Options(0)
            Options(0) = ForeImage & "|" & BlendingMode & "|" & x & "|" & y & "|" & Opacity & "|" & ForelayerNewW & "|" & ForelayerNewH & "|" & RotageAngle
        End If
        ' The backdrop becomes the bottom layer, and its width and height fix the size of the new
        ' PsdImage. Foreground layers are stacked above it in record order.
        Dim Backlayer As New Aspose.PSD.FileFormats.Psd.Layers.Layer(bgStream)
        Dim BackW As Integer = Backlayer.Width
        Dim BackH As Integer = Backlayer.Height
        Dim PsdImage1 As New Aspose.PSD.FileFormats.Psd.PsdImage(BackW, BackH)

        Dim layerlist As New List(Of Aspose.PSD.FileFormats.Psd.Layers.Layer)
        layerlist.Add(Backlayer)
        Dim mode As String
        Dim Ext As String

        For Each Op As String In Options
            arr = Op.Split("|")

            ForeImage = arr(0).Trim
            ' Creating new layer
            Dim fgStream As New FileStream(ForeImage, FileMode.Open)
            Dim fglayer As New Aspose.PSD.FileFormats.Psd.Layers.Layer(fgStream)

            '缩放前景
            If ForelayerNewW <> 0 And ForelayerNewH <> 0 Then
                Dim fw As Integer = fglayer.Width
                Dim fh As Integer = fglayer.Height
                Dim Averagefh As Single = fw / fh
                If fw > BackW Then fw = BackW : fh = fw / Averagefh
                If fh > BackH Then fh = BackH : fw = fh * Averagefh
                If fw > ForelayerNewW Then fw = ForelayerNewW : fh = fw / Averagefh
                If fh > ForelayerNewH Then fh = ForelayerNewH : fw = fh * Averagefh
                fglayer.Resize(fw, fh)
            End If

            '设置图层的各属性
            ' Setting opacity and offset
            fglayer.Opacity = arr(4)
            fglayer.Left = arr(2)
            fglayer.Top = arr(3)
            ' The same RotageAngle is applied to every foreground layer; zero skips the call.
            If RotageAngle <> 0 Then
                fglayer.Rotate(RotageAngle)
            End If
            ' Setting blending mode
            mode = arr(1).ToLower
            ' mode is lowercased, and the first branch whose text is contained wins, so plain colour
            ' comes last, after the modes whose names hold "color". Reordering these tests changes
            ' which mode a string gets. If nothing matches, BlendModeKey keeps the new layer's default.
            If mode.Contains("空缺") Or mode.Contains("absent") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.Absent
            ElseIf mode.Contains("颜色加深") Or mode.Contains("colorburn") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.ColorBurn
            ElseIf mode.Contains("颜色减淡") Or mode.Contains("colordodge") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.ColorDodge
            ElseIf mode.Contains("变暗") Or mode.Contains("darken") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.Darken
            ElseIf mode.Contains("深色") Or mode.Contains("darkercolor") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.DarkerColor
            ElseIf mode.Contains("差值") Or mode.Contains("difference") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.Difference
            ElseIf mode.Contains("溶解") Or mode.Contains("dissolve") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.Dissolve
            ElseIf mode.Contains("划分") Or mode.Contains("divide") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.Divide
            ElseIf mode.Contains("排除") Or mode.Contains("exclusion") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.Exclusion
            ElseIf mode.Contains("强光") Or mode.Contains("hardlight") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.HardLight
            ElseIf mode.Contains("实色混合") Or mode.Contains("hardmix") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.HardMix
            ElseIf mode.Contains("色调") Or mode.Contains("hue") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.Hue
            ElseIf mode.Contains("浅色") Or mode.Contains("lightercolor") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.LighterColor
            ElseIf mode.Contains("变亮") Or mode.Contains("lighten") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.Lighten
            ElseIf mode.Contains("线性加深") Or mode.Contains("linearburn") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.LinearBurn
            ElseIf mode.Contains("线性减淡") Or mode.Contains("lineardodge") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.LinearDodge
            ElseIf mode.Contains("线性光") Or mode.Contains("linearlight") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.LinearLight
            ElseIf mode.Contains("发光") Or mode.Contains("luminosity") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.Luminosity
            ElseIf mode.Contains("正片叠底") Or mode.Contains("multiply") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.Multiply
            ElseIf mode.Contains("正常") Or mode.Contains("normal") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.Normal
            ElseIf mode.Contains("叠加") Or mode.Contains("overlay") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.Overlay
            ElseIf mode.Contains("穿透") Or mode.Contains("passthrough") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.Passthrough
            ElseIf mode.Contains("点光") Or mode.Contains("pinlight") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.PinLight
            ElseIf mode.Contains("饱和") Or mode.Contains("saturation") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.Saturation
            ElseIf mode.Contains("过滤") Or mode.Contains("screen") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.Screen
            ElseIf mode.Contains("柔光") Or mode.Contains("softlight") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.SoftLight
            ElseIf mode.Contains("相减") Or mode.Contains("subtract") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.Subtract
            ElseIf mode.Contains("艳光") Or mode.Contains("vividlight") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.VividLight
            ElseIf mode.Contains("着色") Or mode.Contains("color") Then
                fglayer.BlendModeKey = Aspose.PSD.FileFormats.Core.Blending.BlendMode.Color
            End If

            ' Each foreground stream is released once its layer has been configured, while
            ' bgStream stays open until after the save.
            fgStream.Dispose()
            fgStream = Nothing

            layerlist.Add(fglayer)
        Next

        ' Assigning layers to PsdImage.Layers property
        PsdImage1.Layers = layerlist.ToArray


        ' When a preview width is given, the whole image is scaled and OutFile is replaced by
        ' Preview.jpg under APPPath. The caller sees that path through the ByRef argument, and the
        ' JPEG branch below is used.
        If PreviewNewW > 0 Then
            PsdImage1.Resize(PreviewNewW, PreviewNewH)
            OutFile = APPPath & "\Preview.jpg"
        End If


        ' An extension other than .png, .jp*, .gif, .tif* or .bmp matches no branch: nothing is
        ' written, and the raised error makes the function return False.
        Ext = System.IO.Path.GetExtension(OutFile).ToLower

        ' Each pass tries one save. Only a disk-full error with prompting on and the user choosing
        ' to retry leads to another pass; every other outcome leaves the loop.
        Do
            If Ext = ".png" Then
                Dim ImageOptions As New Aspose.PSD.ImageOptions.PngOptions
                ImageOptions.ColorType = Aspose.PSD.FileFormats.Png.PngColorType.TruecolorWithAlpha
                ' From the first On Error Resume Next onward, later errors in this function,
                ' including those from disposal, are trapped and kept only in Err. The final
                ' Err.Number therefore decides the result.
                On Error Resume Next
                PsdImage1.Save(OutFile, ImageOptions)
            ElseIf Ext.Contains(".jp") Then
                Dim ImageOptions As New Aspose.PSD.ImageOptions.JpegOptions
                ImageOptions.Quality = Quality
                On Error Resume Next
                PsdImage1.Save(OutFile, ImageOptions)
            ElseIf Ext.Contains(".gif") Then
                Dim ImageOptions As New Aspose.PSD.ImageOptions.GifOptions
                On Error Resume Next
                PsdImage1.Save(OutFile, ImageOptions)
            ElseIf Ext.Contains(".tif") Then
                Dim ImageOptions As New Aspose.PSD.ImageOptions.TiffOptions(Aspose.PSD.FileFormats.Tiff.Enums.TiffExpectedFormat.Default)
                On Error Resume Next
                PsdImage1.Save(OutFile, ImageOptions)
            ElseIf Ext.Contains(".bmp") Then
                Dim ImageOptions As New Aspose.PSD.ImageOptions.BmpOptions
                On Error Resume Next
                PsdImage1.Save(OutFile, ImageOptions)
            Else
                On Error Resume Next
                Err.Raise(5)
            End If
            ' Error 61 is the runtime's disk-full error. When NoTip is already True, the function
            ' gives up without asking.
            If Err.Number = 61 Then
                If Not NoTip Then
                    ' MsgBoxStyle.OkCancel (1) Or YesNo (4) gives 5, the RetryCancel button set.
                    ' Retry repeats the save. Cancel sets NoTip to True, so later calls that pass
                    ' the same variable stay silent.
                    Dim R As Integer = MsgBox(OutFile.Substring(0, 1) & "盘空间不足，请释放磁盘空间之后重试保存！", MsgBoxStyle.OkCancel Or MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, "消息")
                    If R = MsgBoxResult.Cancel Then
                        NoTip = True
                        Exit Do
                    End If
                Else
                    Exit Do
                End If
            Else
                Exit Do
            End If

        Loop Until Err.Number <> 61 Or NoTip


        bgStream.Dispose()
        bgStream = Nothing

        ' Disposing object
        PsdImage1.Dispose()
        PsdImage1 = Nothing

        ' True only when the last save, or the error raised for an unknown extension, left no
        ' error number.
        Return Err.Number = 0
    End Function
#End Region
#Region "文本编码转换"
    ''' <summary>
    ''' BinaryReader.Close also closes Fs, so the caller cannot reuse the stream. A file shorter
    ''' than two bytes holds no mark and is read as GB2312.
    ''' </summary>
    Private Shared Function GetEncoding(ByVal Fs As FileStream) As System.Text.Encoding
        Dim r As BinaryReader = New BinaryReader(Fs, System.Text.Encoding.Default)
        ' Reading advances Fs by up to three bytes, but only the first two are compared.
        Dim ssBytes() As Byte = r.ReadBytes(3)
        r.Close()
        ' FE FF marks UTF-16 big endian and FF FE marks UTF-16 little endian. Any other lead byte
        ' of &HEF or more, as in the UTF-8 mark EF BB BF, is taken as UTF-8. Lower bytes mean the
        ' ANSI page GB2312 (code page 936).
        If ssBytes.Length > 1 AndAlso ssBytes(0) >= &HEF Then
            If ssBytes(0) = &HFE AndAlso ssBytes(1) = &HFF Then
                Return System.Text.Encoding.BigEndianUnicode
            Else
                If ssBytes(0) = &HFF AndAlso ssBytes(1) = &HFE Then
                    Return System.Text.Encoding.Unicode
                Else
                    Return System.Text.Encoding.UTF8
                End If
            End If
        Else
            ' Example: a file beginning 41 42 has a first byte below &HEF, so it is read as
            ' GB2312. A UTF-8 file without a mark that begins with ASCII text falls here as well.
            Return System.Text.Encoding.GetEncoding("GB2312")
        End If
    End Function

    ''' <summary>
    ''' 文本文件编码转换
    ''' </summary>
    ''' <param name="TxtFilename">文件名</param>
    ''' <param name="DestFilename">保存文件名</param>
    ''' <param name="DestCode">目标编码，Ansi|utf8|BigUnicode|unicode,默认ANSI</param>
    ''' <returns>Bool</returns>
    Public Function TxtCodeConverter(ByVal TxtFilename As String,
        Optional ByVal DestCode As String = "ansi",
        Optional ByVal DestFilename As String = "",
        Optional ByRef NoTip As Boolean = True) As Boolean
        ' The whole text is held in s before the destination is opened. FileMode.Create truncates
        ' an existing file, so when DestFilename is empty the source is overwritten in place only
        ' after it has been read.
        Dim s As String = ReadTxtFile(TxtFilename)
        Dim FS2 As FileStream
        Dim sw As StreamWriter
        If DestFilename = "" Then DestFilename = TxtFilename
        ' Lower-casing lets values such as "UTF8" or "BigUnicode" match the Contains tests.
        DestCode = DestCode.ToLower
        FS2 = New FileStream(DestFilename, System.IO.FileMode.Create, System.IO.FileAccess.Write)
        ' Tested in order: "ansi" or "gb2312" gives GB2312 (code page 936), then "utf", then
        ' "big". Every other value, including "unicode", gives UTF-16 little endian.
        If DestCode.Contains("ansi") Or DestCode.Contains("gb2312") Then sw = New StreamWriter(FS2, System.Text.Encoding.GetEncoding("GB2312")) Else If DestCode.Contains("utf") Then sw = New StreamWriter(FS2, System.Text.Encoding.UTF8) Else If DestCode.Contains("big") Then sw = New StreamWriter(FS2, System.Text.Encoding.BigEndianUnicode) Else sw = New StreamWriter(FS2, System.Text.Encoding.Unicode)
        ' StreamWriter writes the encoding's byte-order mark first for UTF-8, UTF-16 LE and UTF-16
        ' BE, the same marks GetEncoding checks. GB2312 output has no mark.
        Do
            ' With NoTip at its default of True, the loop runs once and any error is only recorded
            ' in Err.
            On Error Resume Next
            sw.Write(s)
            On Error Resume Next
            sw.Flush()
            ' The loop repeats only on a disk-full error while prompting is on.
            If Err.Number = 61 And Not NoTip Then If ShowDiskFullReport(DestFilename.Substring(0, 1), NoTip) Then Exit Do
        Loop While Err.Number = 61 And Not NoTip
        ' Closing the writer flushes it and also closes FS2, which it wraps.
        sw.Close()
        sw.Dispose()
        sw.Close()
        sw = Nothing
        FS2.Close()
        FS2.Dispose()
        FS2 = Nothing
        ' The result reflects the error state left after the write, the flush and the closing
        ' calls.
        Return Err.Number = 0
    End Function
#End Region
#Region "EXCEL转换为其他格式"
    ''' <summary>
    ''' Opens an Excel workbook with Aspose.Cells, optionally with a password, and saves it in the
    ''' format named by DestType, with a retry dialog when saving fails and NoTip is False.
    ''' </summary>
    Public Function SaveExcelAs(ByVal ExcelFilename As String,
                                ByVal SaveAsFilename As String,
                                ByVal AppPath As String,
                                ByVal LicenseFile As String,
                                Optional ByVal NoTip As Boolean = True, Optional ByVal DestType As String = "txt", Optional ByVal OpenPassword As String = "") As Boolean
        Dim license1 As Aspose.Cells.License = New Aspose.Cells.License()
        ' Unlike the PSD routine, which uses LicenseFile as given, this one joins it to AppPath. A
        ' failure is trapped and leaves the library unlicensed.
        On Error Resume Next
        license1.SetLicense(AppPath & "\" & LicenseFile)
        On Error Resume Next
        Dim loadOptions As Aspose.Cells.LoadOptions = New Aspose.Cells.LoadOptions()
        On Error Resume Next
        loadOptions.Password = OpenPassword
        On Error Resume Next
        ' Because errors resume, a constructor that throws, for example on a wrong or missing
        ' password, skips the assignment and leaves wb as Nothing. The prompt below relies on
        ' that.
        Dim wb As Aspose.Cells.Workbook = New Aspose.Cells.Workbook(ExcelFilename, loadOptions)
        If wb Is Nothing Then
            Do
                ' An empty or blank answer abandons the conversion and returns False. Otherwise
                ' the workbook is reopened with the entered password.
                Dim Pswd As String = InputBox("Urls来源的Excel文件打开失败，可能存在打开密码！请填写Excel打开密码后重试！", "消息").Trim
                If Pswd <> "" Then
                    loadOptions.Password = Pswd
                    wb = New Aspose.Cells.Workbook(ExcelFilename, loadOptions)
                    If wb Is Nothing Then
                        ' The combined style value 5 gives Retry and Cancel buttons. Cancel
                        ' returns False, and Retry asks for the password again.
                        Dim R As Integer = MsgBox("打开密码不正确！", MsgBoxStyle.OkCancel Or MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, "消息")
                        If R = MsgBoxResult.Cancel Then Return False
                    End If
                Else
                    Return False
                End If
            Loop While wb Is Nothing
        End If
        Do
            ' DestType must match one of the four lower-case names exactly. Any other value saves
            ' nothing.
            Select Case DestType
                Case "txt"
                    On Error Resume Next
                    wb.Save(SaveAsFilename, Aspose.Cells.SaveFormat.TabDelimited)
                Case "pdf"
                    On Error Resume Next
                    wb.Save(SaveAsFilename, Aspose.Cells.SaveFormat.Pdf)
                Case "xls"
                    On Error Resume Next
                    wb.Save(SaveAsFilename, Aspose.Cells.SaveFormat.Excel97To2003)
                Case "xlsx"
                    On Error Resume Next
                    wb.Save(SaveAsFilename, Aspose.Cells.SaveFormat.Xlsx)
            End Select
            ' The Boolean is converted to an Integer: Not NoTip is -1 when NoTip is False and 0
            ' when it is True. Example: Err.Number 61 with NoTip False gives 61 And -1 = 61, which
            ' is non-zero, so the disk-space message appears for any non-zero error number. With
            ' NoTip True the And gives 0.
            If Err.Number And Not NoTip Then
                Dim R As Integer = MsgBox(SaveAsFilename.Substring(0, 1) & "盘空间不足，请释放空间后重试保存！", MsgBoxStyle.OkCancel Or MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, "消息")
                If R = MsgBoxResult.Cancel Then
                    Exit Do
                End If
            Else
                ' With prompting off, one attempt is made whatever its outcome. With prompting on
                ' and no error, the Until test ends the loop.
                If NoTip Then Exit Do
            End If
        Loop Until Err.Number = 0
        wb.Dispose()
        wb = Nothing
        ' The result is computed after Dispose, whose trapped errors would also count.
        Return Err.Number = 0
    End Function
#End Region

    ''' <summary>
    ''' Reads every input from Thread* members, which must be set before the call, and stores the
    ''' chosen splitter's result in MulDosResult. The extension is matched by substring after
    ''' lower-casing, so ".TIFF" selects the TIFF branch.
    ''' </summary>
    Private Function ThreadForExtractAllImage() As Integer
        Dim Ext As String = System.IO.Path.GetExtension(ThreadFile).ToLower

        If Ext.Contains("gif") Then
            MulDosResult = SplitGif(ThreadFile, ThreadSavepath, ThreadSavename, ThreadExt, ThreadVLD, ThreadJpgQuality, ThreadStartpage, ThreadEndPage, ThreadTogray, ThreadNoTip)
        ElseIf Ext.Contains("tif") Then
            MulDosResult = SplitTiff(ThreadFile, ThreadSavepath, ThreadSavename, ThreadExt, ThreadJpgQuality, ThreadNoTip, ThreadVLD, ThreadTogray, ThreadStartpage, ThreadEndPage)
        ElseIf Ext.Contains("pdf") Then
            MulDosResult = SplitPdf(ThreadFile, ThreadSavepath, ThreadLincensFile, ThreadVLD, ThreadStartpage, ThreadEndPage, ThreadNoTip, "", "")
        End If

        ' ThreadHasExit is set after any branch, including for an extension that matches none, in
        ' which case MulDosResult is left unchanged.
        ThreadHasExit = True
    End Function

    ''' <summary>
    ''' Works like the extraction routine, but calls the crop routine for GIF, TIFF or PDF with the
    ''' Thread* crop members: origin, size, percent mode, page range and crop range.
    ''' </summary>
    Private Function ThreadForCutMultipageImage() As Integer
        Dim Ext As String = System.IO.Path.GetExtension(ThreadFile).ToLower

        If Ext.Contains("gif") Then
            MulDosResult = CropGif(ThreadFile, ThreadSavepath, ThreadBackCanvasFile, ThreadCutX, ThreadCutY, ThreadCutW, ThreadCutH, ThreadCutPercentMode, ThreadRepeat, ThreadDelay, ThreadStartpage, ThreadEndPage, ThreadCropRange, ThreadVLD, ThreadNoTip, ThreadTogray, ThreadTranspRed, ThreadTranspGreen, ThreadTranspBlue, False, False, False)
        ElseIf Ext.Contains("tif") Then
            MulDosResult = CropTiff(ThreadFile, ThreadSavepath, ThreadBackCanvasFile, ThreadCutX, ThreadCutY, ThreadCutW, ThreadCutH, ThreadVLD, ThreadTiffCompressMode, ThreadNoTip, ThreadCutPercentMode, ThreadStartpage, ThreadEndPage, ThreadTogray, ThreadCropRange, 98, False, False, False, 255, "0-None,1-LZW,2-CT3,3-CT4,4-RLE")
        ElseIf Ext.Contains("pdf") Then
            MulDosResult = CropPdf(ThreadFile, ThreadSavepath, ThreadLincensFile, ThreadCutX, ThreadCutY, ThreadCutW, ThreadCutH, ThreadCutPercentMode, ThreadVLD, ThreadStartpage, ThreadEndPage, ThreadNoTip, ThreadCropRange, False, 80)
        End If

        ' Set on every path, so a caller watching this flag sees completion even when no crop
        ' routine ran.
        ThreadHasExit = True
    End Function


End Class
