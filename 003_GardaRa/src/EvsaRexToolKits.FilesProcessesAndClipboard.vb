Imports System.Runtime.InteropServices
Imports System.Drawing.Text
Imports System.Drawing

Partial Public Class EvsaRexToolKits

#Region "Aspose PDF"

    ''' <summary>
    ''' Copies pages StartPage..EndPage into a new PDF. Returns 0 if the file cannot be opened or
    ''' the copy cannot be saved, -1 for an invalid range, and otherwise the capped page count.
    ''' </summary>
    Public Function DrawPdfPages(ByVal PdfFile As String, ByVal DrawPdfsSaveFile As String, ByVal LicenseFile As String, Optional IsVLD As Boolean = False, Optional StartPage As Integer = 1, Optional EndPage As Integer = 0, Optional ByRef NoTip As Boolean = False, Optional Password As String = "") As Integer
        ' Setting the license runs under On Error Resume Next, so a missing or unreadable license
        ' file does not stop the copy.
        Dim pLicense As New Aspose.Pdf.License
        Dim DrawPageCount As Integer
        Dim i As Integer

        ' On Error Resume Next stays active for the rest of the procedure, so later failures do
        ' not throw and are seen only through Err.Number.
        On Error Resume Next
        pLicense.SetLicense(LicenseFile)
        On Error Resume Next

        ' If the constructor fails, the assignment is skipped under Resume Next and pdfDoc stays
        ' Nothing, so the next line returns 0.
        Dim pdfDoc As New Aspose.Pdf.Document(PdfFile, Password)
        If pdfDoc Is Nothing Then Return 0

        Dim k As Integer = pdfDoc.Pages.Count
        ' EndPage outside 1..k is clamped to the last page, e.g. k = 10 and EndPage = 0 gives
        ' EndPage = 10.
        If EndPage > k Or EndPage < 1 Then EndPage = k
        If StartPage < 1 Or StartPage > EndPage Then
            pdfDoc.Dispose()
            pdfDoc = Nothing
            Return -1
        End If

        '取决是单页还是双页
        DrawPageCount = EndPage - StartPage + 1
        ' Without IsVLD only the returned count is capped at half the source pages; the loop below
        ' still copies every page from StartPage to EndPage. k / 2 is a Double rounded to even on
        ' assignment: k = 7 gives 3.5, stored as 4, and k = 5 gives 2.5, stored as 2.
        If Not IsVLD And DrawPageCount > k / 2 Then DrawPageCount = k / 2

        Dim NewPDF As New Aspose.Pdf.Document
        For i = StartPage To EndPage
            ProgInfos = "抽取Pdf页面中..." & i & "/" & EndPage
            ' Aspose.Pdf page indexes start at 1, so i runs over the same numbers the caller
            ' passed.
            NewPDF.Pages.Add(pdfDoc.Pages(i))
        Next
        Do
            ' Each On Error statement resets Err, so every pass tests only the error from this
            ' Save.
            On Error Resume Next
            NewPDF.Save(DrawPdfsSaveFile, Aspose.Pdf.SaveFormat.Pdf)
            ' NoTip is passed ByRef, so ShowDiskFullReport can set it and end the loop. The first
            ' character of the path serves as the drive letter.
            If Err.Number = 61 And Not NoTip Then If ShowDiskFullReport(DrawPdfsSaveFile.Substring(0, 1), NoTip) Then Exit Do
            Application.DoEvents()
        Loop While Err.Number = 61 And Not NoTip
        ' Any save error left after the loop makes the result 0, although the page range was
        ' valid.
        If Err.Number <> 0 Then DrawPageCount = 0

        NewPDF.Dispose()
        NewPDF = Nothing
        pdfDoc.Dispose()
        pdfDoc = Nothing

        Return DrawPageCount
    End Function


#End Region

#Region "辅助功能"

    ''' <summary>
    ''' Each time comes back as a local-time string formatted by the current culture. There is no
    ''' error handling, so any exception from the IO.File calls reaches the caller.
    ''' </summary>
    Public Sub GetFileDateTime(ByVal sFile As String, ByRef ModDateTime As String, ByRef CreateDateTime As String, ByRef LastAcessDateTime As String)
        ModDateTime = IO.File.GetLastWriteTime(sFile).ToString
        CreateDateTime = IO.File.GetCreationTime(sFile).ToString
        LastAcessDateTime = IO.File.GetLastAccessTime(sFile).ToString
    End Sub

    Public Function ModifyFileDateTime(ByVal sFile As String, ByVal OutFile As String, Optional ByVal ModDateTime As String = "", Optional ByVal CreateDateTime As String = "", Optional ByVal LastAcessDateTime As String = "") As Boolean
        ' Dir returns only the file name of an existing file, or an empty string when the file is
        ' absent. The copy therefore runs when the names differ, for example when OutFile does not
        ' exist yet.
        If Dir(sFile) <> Dir(OutFile) Then
            On Error Resume Next
            FileCopy(sFile, OutFile)
        End If
        ' The creation time goes first: Mono, which cannot set it, writes it to the access time.
        If CreateDateTime <> "" Then
            On Error Resume Next
            ' CDate parses with the current culture, so the strings should use the format that
            ' GetFileDateTime produces.
            IO.File.SetCreationTime(OutFile, CDate(CreateDateTime))
        End If
        If LastAcessDateTime <> "" Then
            On Error Resume Next
            IO.File.SetLastAccessTime(OutFile, CDate(LastAcessDateTime))
        End If
        If ModDateTime <> "" Then
            On Error Resume Next
            IO.File.SetLastWriteTime(OutFile, CDate(ModDateTime))
        End If
        ' Each earlier On Error statement cleared Err. The result reflects only failures after the
        ' last branch taken: a failed SetCreationTime followed by a successful SetLastWriteTime
        ' returns True.
        Return Err.Number = 0
    End Function

    Public Function ImageConverter(ByVal InputFile As String, ByVal OutFile As String, Optional TiffCompressMode As Integer = 0, Optional ByRef NoTip As Boolean = False, Optional ByVal OverWr As Boolean = False) As Boolean
        Dim dstImage As Bitmap
        Dim ext As String
        Dim IsSaveTiff As Boolean
        Dim oStream As IO.MemoryStream
        Dim ep As System.Drawing.Imaging.EncoderParameters
        Dim OverWriteName As String

        On Error Resume Next

        ' Image.FromFile keeps InputFile locked until the image is disposed. That is why the
        ' overwrite branch disposes it before Kill.
        dstImage = Image.FromFile(InputFile)
        If dstImage Is Nothing Then Return False

        ext = System.IO.Path.GetExtension(OutFile)
        ' Contains(".tif") matches both .tif and .tiff.
        IsSaveTiff = ext.ToLower.Contains(".tif")
        ' The encoder whose extensions hold OutFile's extension, so the file is re-encoded as its name says.
        Dim ExtFormat As System.Drawing.Imaging.ImageFormat
        For Each Codec As System.Drawing.Imaging.ImageCodecInfo In System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
            ' FilenameExtension holds lists like "*.JPG;*.JPEG;*.JPE;*.JFIF". Appending ";" lets
            ' the last entry match too, e.g. ".jpeg" finds "*.jpeg;". The last matching codec
            ' wins. If none matches, ExtFormat stays Nothing and the non-TIFF Save fails.
            If (Codec.FilenameExtension & ";").ToLower.Contains("*" & ext.ToLower & ";") Then ExtFormat = New System.Drawing.Imaging.ImageFormat(Codec.FormatID)
        Next

        If Not dstImage Is Nothing Then
            If IsSaveTiff Then
                ep = New System.Drawing.Imaging.EncoderParameters(2)
                oStream = New IO.MemoryStream
                If TiffCompressMode = 0 Then '无压缩
                    ep.Param(0) = New System.Drawing.Imaging.EncoderParameter(Imaging.Encoder.Compression, CLng(System.Drawing.Imaging.EncoderValue.CompressionNone))
                ElseIf TiffCompressMode = 1 Then 'LZW压缩
                    ep.Param(0) = New System.Drawing.Imaging.EncoderParameter(Imaging.Encoder.Compression, CLng(System.Drawing.Imaging.EncoderValue.CompressionLZW))
                ElseIf TiffCompressMode = 2 Then '能保持全部清晰度的紧凑型可靠压缩方式
                    ep.Param(0) = New System.Drawing.Imaging.EncoderParameter(Imaging.Encoder.Compression, CLng(System.Drawing.Imaging.EncoderValue.CompressionCCITT3))
                ElseIf TiffCompressMode = 3 Then '需要耗时的压缩方式，但能保证不影响图片品质
                    ep.Param(0) = New System.Drawing.Imaging.EncoderParameter(Imaging.Encoder.Compression, CLng(System.Drawing.Imaging.EncoderValue.CompressionCCITT4))
                ElseIf TiffCompressMode = 4 Then '扫描文件一般的压缩方式
                    ep.Param(0) = New System.Drawing.Imaging.EncoderParameter(Imaging.Encoder.Compression, CLng(System.Drawing.Imaging.EncoderValue.CompressionRle))
                End If
                ep.Param(1) = New System.Drawing.Imaging.EncoderParameter(System.Drawing.Imaging.Encoder.SaveFlag, CLng(System.Drawing.Imaging.EncoderValue.MultiFrame))
            End If
            ' The temporary name sits in OutFile's folder with OutFile's extension and is used
            ' only when OverWr replaces the input.
            OverWriteName = System.IO.Path.GetDirectoryName(OutFile) & "\TmpConvert" & ext

            ' With OverWr, the converted file is renamed to InputFile's name. The new encoding
            ' then sits under the old extension, e.g. in.png with OutFile x.jpg ends as JPEG data
            ' in in.png.
            If OverWr Then
                Do
                    If IsSaveTiff Then
                        ' libgdiplus has no SaveAdd and writes every TIFF uncompressed, so the TIFF is written by SaveTiffPage.
                        SaveTiffPage(dstImage, dstImage, TiffCompressMode, OverWriteName)
                    Else
                        On Error Resume Next
                        dstImage.Save(OverWriteName, ExtFormat)
                    End If
                    If Err.Number = 61 And Not NoTip Then If ShowDiskFullReport(OverWriteName.Substring(0, 1), NoTip) Then Exit Do
                    Application.DoEvents()
                Loop While Err.Number = 61 And Not NoTip
                dstImage.Dispose()
                dstImage = Nothing
                On Error Resume Next
                Kill(InputFile)
                On Error Resume Next
                Rename(OverWriteName, InputFile)
                ' The On Error at the rename cleared earlier errors, so the result depends on the
                ' rename alone.
                ImageConverter = Err.Number = 0
            Else
                Do
                    If IsSaveTiff Then
                        ' libgdiplus has no SaveAdd and writes every TIFF uncompressed, so the TIFF is written by SaveTiffPage.
                        SaveTiffPage(dstImage, dstImage, TiffCompressMode, OutFile)
                    Else
                        On Error Resume Next
                        dstImage.Save(OutFile, ExtFormat)
                    End If
                    If Err.Number = 61 And Not NoTip Then If ShowDiskFullReport(OutFile.Substring(0, 1), NoTip) Then Exit Do
                    Application.DoEvents()
                Loop While Err.Number = 61 And Not NoTip
                ' With a full disk and NoTip already True, the loop runs once and the result is
                ' False.
                ImageConverter = Err.Number = 0
            End If

        Else
            ImageConverter = False
        End If

        On Error Resume Next
        ' In the overwrite branch dstImage is already Nothing, and the failing Dispose is
        ' swallowed by Resume Next.
        dstImage.Dispose()
        dstImage = Nothing
    End Function

    Public Function CropPdf(ByVal PdfFile As String, ByVal SavePdfFile As String, ByVal LicenseFile As String, ByVal x As Single, ByVal y As Single, ByVal W As Single, ByVal H As Single, Optional PercentCutMode As Boolean = True, Optional ByVal IsVLD As Boolean = False, Optional ByVal StartPage As Integer = 1, Optional ByVal EndPage As Integer = 0, Optional ByRef NoTip As Boolean = False, Optional CropPageRange As String = "", Optional CompressMode As Boolean = False, Optional CompressValue As Integer = 80) As Integer
        Dim pLicense As New Aspose.Pdf.License
        Dim intTotal As Integer, CropTotal As Integer
        Dim i As Integer
        Dim CropPdfWidth As Integer, CropPdfHeight As Integer
        Dim CropX As Integer, CropY As Integer, CropW As Integer, CropH As Integer
        ' This rectangle, built from x, y, W and H as given, is used unchanged on every page when
        ' PercentCutMode is False.
        Dim pageNotes As Aspose.Pdf.Rectangle = New Aspose.Pdf.Rectangle(x, y, W, H)
        Dim CropRanges() As String
        Dim tmpRanges() As String, IndexA As Integer, IndexB As Integer
        Dim iMax As Integer
        Dim j As Integer

        On Error Resume Next
        pLicense.SetLicense(LicenseFile)
        On Error Resume Next

        ' Unlike DrawPdfPages, this opens the document without a password.
        Dim pdfDoc As New Aspose.Pdf.Document(PdfFile)
        If pdfDoc Is Nothing Then Return 0

        '进行部分页面裁剪
        Dim MaxPageCount As Integer = pdfDoc.Pages.Count
        If EndPage > MaxPageCount Or EndPage < 1 Then EndPage = MaxPageCount
        If StartPage < 1 Or StartPage > EndPage Then
            pdfDoc.Dispose()
            pdfDoc = Nothing
            Return -1
        End If

        '取最终裁剪页数是单页还是双页
        intTotal = EndPage - StartPage + 1
        ' This is the same half-page cap as in DrawPdfPages, rounded to even when assigned to the
        ' Integer.
        If Not IsVLD And intTotal > MaxPageCount / 2 Then intTotal = MaxPageCount / 2

        '进行裁剪操作
        CropRanges = CropPageRange.Split(",")
        iMax = CropRanges.GetUpperBound(0)
        For i = 1 To MaxPageCount
            ProgInfos = i & "/" & MaxPageCount
            ' The test runs before the count rises, so up to intTotal + 1 pages get a crop box:
            ' with intTotal = 2, pages are cropped while CropTotal is 0, 1 and 2.
            If CropTotal <= intTotal Then
                ' With an empty range string, StartPage..EndPage picks the pages. Otherwise the
                ' string picks them, and StartPage and EndPage only set the cap.
                If CropPageRange = "" Then
                    If i >= StartPage And i <= EndPage Then
                        '不同尺寸的Pdf一样能裁剪
                        If PercentCutMode Then
                            CropPdfWidth = pdfDoc.Pages(i).PageInfo.Width
                            CropPdfHeight = pdfDoc.Pages(i).PageInfo.Height
                            ' Percentages are applied per page, so pages of different sizes each
                            ' get their own box: width 600 with x = 10 gives CropX = 60. The
                            ' results are stored as Integer.
                            CropX = CropPdfWidth / 100 * x
                            CropY = CropPdfHeight / 100 * y
                            CropW = CropPdfWidth / 100 * W
                            CropH = CropPdfHeight / 100 * H
                            pageNotes = New Aspose.Pdf.Rectangle(CropX, CropY, CropW, CropH)
                        End If
                        CropTotal = CropTotal + 1
                        pdfDoc.Pages(i).CropBox = pageNotes
                    End If
                Else
                    For j = 0 To iMax
                        tmpRanges = CropRanges(j).Split("-")
                        ' IndexB is reset for each item so that a single page keeps no bound from
                        ' the previous item.
                        IndexB = 0
                        IndexA = tmpRanges(0)
                        On Error Resume Next
                        ' For an item such as "7" there is no second part; the index error is
                        ' swallowed, IndexB stays 0, and the next line makes the range 7-7.
                        IndexB = tmpRanges(1)
                        If IndexB = 0 Then IndexB = IndexA
                        ' A page inside two overlapping items is counted twice in CropTotal.
                        If i >= IndexA And i <= IndexB Then
                            '不同尺寸的Pdf一样能裁剪
                            CropTotal = CropTotal + 1
                            If PercentCutMode Then
                                CropPdfWidth = pdfDoc.Pages(i).PageInfo.Width
                                CropPdfHeight = pdfDoc.Pages(i).PageInfo.Height
                                CropX = CropPdfWidth / 100 * x
                                CropY = CropPdfHeight / 100 * y
                                CropW = CropPdfWidth / 100 * W
                                CropH = CropPdfHeight / 100 * H
                                pageNotes = New Aspose.Pdf.Rectangle(CropX, CropY, CropW, CropH)
                            End If
                            pdfDoc.Pages(i).CropBox = pageNotes
                        End If
                    Next
                End If
            End If
            Application.DoEvents()
        Next

        Do
            On Error Resume Next
            ' The whole document is saved, with unselected pages left uncropped.
            pdfDoc.Save(SavePdfFile, Aspose.Pdf.SaveFormat.Pdf)
            If Err.Number = 61 And Not NoTip Then If ShowDiskFullReport(SavePdfFile.Substring(0, 1), NoTip) Then Exit Do
            Application.DoEvents()
        Loop While Err.Number = 61 And Not NoTip

        pdfDoc.Dispose()
        pdfDoc = Nothing

        ' Returns the number of pages cropped when the save ended without error, and otherwise
        ' the default 0. An invalid range returns -1.
        If Err.Number = 0 Then CropPdf = CropTotal
    End Function

    ''' <summary>
    ''' The ShowDialog result is not checked, so on Cancel the caller gets SelectedPath as it was
    ''' before the dialog, normally SelPath.
    ''' </summary>
    Public Function PickFolder(ByVal Title As String, Optional ByVal SelPath As String = "", Optional ByVal NewFolder As Boolean = False) As String
        Dim fo As New FolderBrowserDialog
        fo.SelectedPath = SelPath
        fo.Description = Title
        fo.ShowNewFolderButton = NewFolder
        fo.ShowDialog()
        Return fo.SelectedPath
    End Function

    '以后台进程独立运行程序命令
    Public Function YCShellexecuteAndReturnPID(ByVal ExeRunFullPathname As String, ByVal CmdLine As String, Optional ByVal HiddenWindow As Boolean = True) As Integer
        ' UseShellExecute is True, so the output cannot be redirected and only WindowStyle
        ' controls visibility. The PID is returned. If Start fails under Resume Next, reading Id
        ' fails too, the Return is skipped and the result is 0.
        Dim oProcessStartInfo As ProcessStartInfo
        oProcessStartInfo = New ProcessStartInfo
        ' Replacing the shared oProcess means a later GetExeCmdLineOutputs acts on this process.
        oProcess = New Process
        oProcessStartInfo.FileName = ExeRunFullPathname
        oProcessStartInfo.Arguments = CmdLine
        oProcessStartInfo.UseShellExecute = True
        oProcessStartInfo.CreateNoWindow = True 'UseShellExecute为False时才生效
        On Error Resume Next
        oProcessStartInfo.RedirectStandardError = False
        On Error Resume Next
        oProcessStartInfo.RedirectStandardOutput = False
        If HiddenWindow Then
            oProcessStartInfo.WindowStyle = ProcessWindowStyle.Hidden
        Else
            oProcessStartInfo.WindowStyle = ProcessWindowStyle.Normal
        End If
        oProcess.StartInfo = oProcessStartInfo
        oProcess.Start()
        Return oProcess.Id
    End Function

    Public Function RunExeCmdLine(ByVal ExeRunFullPathname As String, ByVal CmdLine As String, Optional ByVal OutputErrOut As Boolean = False, Optional ByVal WaitForExit As Boolean = False) As Boolean
        Dim oProcessStartInfo As ProcessStartInfo
        oProcessStartInfo = New ProcessStartInfo
        oProcess = New Process
        oProcessStartInfo.FileName = ExeRunFullPathname
        oProcessStartInfo.Arguments = CmdLine
        ' Output can be redirected only with UseShellExecute False.
        oProcessStartInfo.UseShellExecute = False
        oProcessStartInfo.CreateNoWindow = True '隐藏name.exe窗口
        If OutputErrOut Then oProcessStartInfo.RedirectStandardError = True '得到执行后的错误返回
        oProcessStartInfo.RedirectStandardOutput = True
        oProcess.StartInfo = oProcessStartInfo
        oProcess.Start()
        ' When standard error is the stream read, standard output is drained in the background,
        ' so a child that writes much there does not block on a full pipe.
        If OutputErrOut Then oProcess.BeginOutputReadLine()
        '还得加上HasExited占用属性等待异步应用完成才能彻底退出程序，不然一样无法删除处理中的文件！
        On Error Resume Next
        ' The reader starts on standard output and is moved to standard error inside the loop when
        ' OutputErrOut is set.
        Dim er As IO.StreamReader = oProcess.StandardOutput
        Do
            On Error Resume Next
            ' With OutputErrOut the reader switches to standard error.
            If OutputErrOut Then er = oProcess.StandardError
            On Error Resume Next
            ' The reader is kept in oStreamReader so that GetExeCmdLineOutputs can keep reading
            ' the same stream.
            oStreamReader = er
            On Error Resume Next
            ' ReadLine blocks until a line arrives. At end of stream it returns Nothing, Trim then
            ' fails, and ProgInfos keeps its previous text.
            ProgInfos = oStreamReader.ReadLine.Trim '.已完成处理文件总数：1398个
            Application.DoEvents()
            ' The match is a case-insensitive substring test, so a line like "book.pdf" also stops
            ' the loop because it contains "ok".
            If ProgInfos.ToLower.Contains("ok") Or ProgInfos.ToLower.Contains("over") Then Exit Do
        Loop While WaitForExit And Not oProcess.HasExited
        Return True
    End Function

    Public Function GetExeCmdLineOutputs(Optional ByVal Abort As Boolean = False) As String
        On Error Resume Next

        ' HasExit is a shared field. After an abort oProcess is Nothing, this read fails, and
        ' HasExit keeps its last value.
        HasExit = oProcess.HasExited
        If Abort Then
            On Error Resume Next
            oProcess.Kill()
            oProcess.Dispose()
            oProcess = Nothing
            HasExit = True
        ElseIf Not HasExit Then
            Dim str As String
            On Error Resume Next
            ' A blocking read of one line from the stream RunExeCmdLine stored. Once the process
            ' has exited, the function returns Nothing.
            str = oStreamReader.ReadLine.Trim
            GetExeCmdLineOutputs = str
        End If
    End Function

    '参考另一个类所用的目录名称获取函数
    Public Function GetFolders(ByVal InputPath As String, ByRef FoldersCount As Integer) As String()
        ' FoldersCount gets the upper bound, not the length: three subfolders give 2, and none
        ' gives -1.
        Dim tmps As String()
        Dim i As Integer
        tmps = IO.Directory.GetDirectories(InputPath)
        i = tmps.GetUpperBound(0)
        FoldersCount = i
        Return tmps
    End Function

    Public Function GetFiles(ByVal InputPath As String, ByRef FileCount As Integer, Optional ByVal ExtType As String = "*", Optional SearchAllSubFolds As Boolean = True) As String()
        Dim tmps As String()
        Dim i As Integer
        Dim ReplaceChar As String = ""

        Dim Ext As String = ExtType
        ' A list such as "jpg,png" or a value like ".pdf" switches to listing every file with "*"
        ' and then filtering. Any other value goes to GetFiles as the search pattern itself.
        If Ext.Contains(".") Or Ext.Contains(",") Or Ext.Contains(";") Or Ext.Contains("|") Then
            Ext = "*"
            Dim exts As String = Replace(ExtType, ",", "|")
            exts = Replace(exts, ";", "|")

            ' ReplaceChar only marks that the filter below must run.
            ReplaceChar = ReplaceChar & "|"
        End If
        If SearchAllSubFolds Then
            tmps = IO.Directory.GetFiles(InputPath, Ext, IO.SearchOption.AllDirectories)
        Else
            tmps = IO.Directory.GetFiles(InputPath, Ext, IO.SearchOption.TopDirectoryOnly)
        End If
        ' Directory.GetFiles gives no order on Linux; sorted by name as on NTFS, frames and pages follow the names.
        Array.Sort(tmps, StringComparer.OrdinalIgnoreCase)

        ExtType = ExtType.ToLower

        If ReplaceChar <> "" Then
            Dim rt As String, str As String(), fileExt As String
            For Each rt In tmps
                fileExt = IO.Path.GetExtension(rt).ToLower
                ' The test is a substring check against the lowered ExtType, so "jpg,png" keeps
                ' a.JPG and also keeps a file ending in ".pn". Files without an extension are
                ' dropped.
                If fileExt <> "" AndAlso ExtType.Contains(fileExt.Substring(1)) Then
                    ReDim Preserve str(i)
                    str(i) = rt
                    i = i + 1
                End If
            Next
            ' When nothing matches, an empty array is returned and FileCount is 0.
            If str Is Nothing Then str = New String() {}
            FileCount = str.Length
            Return str
        End If

        FileCount = tmps.Length
        Return tmps
    End Function

    '获取指定进程名称的所有运行PID返回值，ExeCaption返回指定程序运行窗口的所有标题， 此函数用来检查程序是否重复运行 与检查写入指定程序的附加参数，便于自定义操作
    Public Function GetExePID(ByRef ExePID As Integer, Optional ByRef ExeCaption As String = "", Optional ByVal Exename As String = "chrome") As String
        ' Exename is lowered and ".exe" removed, so "Chrome.EXE" looks up "chrome".
        Dim i As System.Diagnostics.Process, str As String = "", LastWPSize As Long, LastWPID As Integer, Caption As String = ""
        Exename = Replace(LCase(Exename), ".exe", "")
        For Each i In System.Diagnostics.Process.GetProcessesByName(Exename)
            str = str & i.Id & vbTab
            Caption = Caption & i.MainWindowTitle & vbTab '返回按程序id接到Chrome进程时返回进程窗口全名
            ' Only for chrome is ExePID set, to the process with the largest working set. For
            ' other names it stays 0.
            If LastWPSize < i.WorkingSet64 And Exename.ToLower = "chrome" Then
                LastWPSize = i.WorkingSet64 '返回最后一个chrome进程的所属谷歌访问进程PID
                LastWPID = i.Id
            End If
        Next
        ExePID = LastWPID '程序主进程PID，值不为0且正常调用时一般不用遍历所有返回的PID只需要此PID即可！
        ExeCaption = Caption
        ' The return holds tab-separated IDs, a line break, then the tab-separated window titles
        ' in the same order.
        Return str & vbCrLf & Caption
    End Function

    '获取CUP核心数
    Public Function GetCUPNumber(Optional ByRef OsBit As Integer = 64) As Integer
        ' The system's own word, not the Windows-only ProgramFiles(x86) variable (missing elsewhere, so
        ' a 64-bit Linux read as 32). ProcessorCount counts logical processors.
        If Not Environment.Is64BitOperatingSystem Then OsBit = 32 Else OsBit = 64
        Return Environment.ProcessorCount
    End Function

#End Region

    Public Function GetImageFromClipboard(Optional ByVal SaveToFile As String = "", Optional JpegQuality As Integer = 80, Optional ByRef NoTip As Boolean = False, Optional ByVal ToGray As Boolean = False) As Image
        ' Errors are swallowed, so an unavailable clipboard or a failed save still returns the
        ' image or Nothing.
        On Error Resume Next
        Dim dstImage As Image = My.Computer.Clipboard.GetImage
        If dstImage IsNot Nothing Then
            If SaveToFile <> "" Then SaveImageToFile(dstImage, SaveToFile, JpegQuality, NoTip, ToGray, False, False, False)
            GetImageFromClipboard = dstImage
        End If
    End Function
    Public Sub CopyImageToClipboard(ByVal Image As Image)
        ' Clipboard access needs an STA thread.
        Clipboard.SetImage(Image)
    End Sub
    Public Function WebStringToHanzi(ByVal WebString As String) As String
        ' \w also accepts non-hex letters, and Convert.ToInt32 on those throws with no handler
        ' here.
        Dim r As New System.Text.RegularExpressions.Regex("\\u([\w]{4})")
        Dim mc As System.Text.RegularExpressions.MatchCollection
        mc = r.Matches(WebString)
        If Not mc Is Nothing Then
            For Each sm As System.Text.RegularExpressions.Match In mc
                Dim s1 As String, s2 As String
                Dim b As Byte(), i1 As Integer
                Dim b2 As Byte
                s1 = sm.Value
                s2 = s1.Substring(2)
                b = New Byte(1) {}
                i1 = Convert.ToInt32(s2.Substring(0, 2), 16)
                b2 = Convert.ToInt32(s2.Substring(2), 16)
                b(0) = b2
                b(1) = i1
                ' Replace changes every copy of the escape at once, so repeated escapes are
                ' already gone when their later matches come up.
                WebString = WebString.Replace(s1, System.Text.Encoding.Unicode.GetString(b))
            Next
            ' Regex.Matches returns an empty collection rather than Nothing, so both branches
            ' return the same string.
            Return WebString
        Else
            Return WebString
        End If
    End Function

    Public Function RotatorOpacityText(ByVal BackFile As String, ByVal DrawText As String, ByVal RotationAngle As Single, ByVal x As Integer, ByVal y As Integer, ByVal TextRed As Integer, ByVal TextGreen As Integer, ByVal TextBlue As Integer, ByVal TextAlpha As Integer, ByVal FontName As String, ByVal FontSize As Integer, ByVal TextColorRed As Byte, ByVal TextColorGreen As Byte, ByVal TextColorBlue As Byte, ByVal FontBold As Boolean, ByVal FontUnderline As Boolean, ByVal FontItalic As Boolean, ByVal FontStrikethru As Boolean, Optional Opacity As Integer = 255, Optional ByRef BackImg As Image = Nothing, Optional ByVal SavePath As String = "", Optional ByRef NoTip As Boolean = True, Optional ByVal ToGray As Boolean = False, Optional ByVal JpgQuality As Integer = 80, Optional OpacityValue As String = "0-255") As Object
        Dim g As Graphics, b As Brush, f As Font
        Dim c As Color = Color.FromArgb(TextAlpha, TextRed, TextGreen, TextBlue)  'ARGB (0-RFullColor 100-R75F 200-R50F 255-Red)
        Dim fst As FontStyle = FontStyle.Regular
        If FontBold Then fst = fst Or FontStyle.Bold
        If FontUnderline Then fst = fst Or FontStyle.Underline
        If FontItalic Then fst = fst Or FontStyle.Italic
        If FontStrikethru Then fst = fst Or FontStyle.Strikeout
        Dim bmp As Bitmap
        If BackFile <> "" Then
            ' A file loaded here stays locked because bmp is returned without being disposed.
            ' Without BackFile, BackImg must hold an image.
            bmp = Image.FromFile(BackFile)
            g = Graphics.FromImage(bmp)
        Else
            g = Graphics.FromImage(BackImg)
            bmp = BackImg
        End If
        b = New SolidBrush(c) '输出字符的色调graphics.DrawString
        ' Below 255, the Text* ARGB colour is replaced by the TextColor* channels, with Opacity as
        ' alpha.
        If Opacity < 255 Then b = New SolidBrush(Color.FromArgb(Opacity, CInt(TextColorRed), CInt(TextColorGreen), CInt(TextColorBlue))) '0-255愈小越透
        f = New Font(FontName, FontSize, fst)
        g.TranslateTransform(x, y) '移动字符串
        ' Translating first makes the text rotate about (x, y). With GDI+ y pointing down,
        ' positive angles turn clockwise.
        g.RotateTransform(RotationAngle) '旋转文字
        g.DrawString(DrawText, f, b, New Point(0, 0))
        g.TranslateTransform(0, 0) '复位原点
        g.ResetTransform()

        Dim a1, a2 As Single
        Dim w, h As Integer

        If SavePath <> "" Then SaveImageToFile(bmp, SavePath, JpgQuality, NoTip, ToGray, False, False, False)
        ' MyImg and BackImg receive separate copies, so later drawing on the returned bmp does not
        ' change them.
        MyImg = bmp.Clone
        BackImg = bmp.Clone() '注意一定要克隆一个返回图片才能成功更新current backimg图片
        Return bmp
    End Function

    Public Function GaossianBlurByAspoe(ByVal BackPicFile As String, ByVal LicenseFile As String, ByRef DestImg As Aspose.Imaging.Image, Optional ByVal GammaRed As Single = 1.2, Optional ByVal GammaGreen As Single = 1.2, Optional ByVal GammaBlue As Single = 4.2, Optional ByRef BackImg As Aspose.Imaging.Image = Nothing, Optional ByVal JpegQuality As Integer = 80, Optional ByVal SavePath As String = "", Optional ByRef NoTip As Boolean = True, Optional ByVal ToGray As Boolean = False) As Aspose.Imaging.Image
        Dim rasterImg As Aspose.Imaging.RasterImage
        ' A file is loaded, and the license set, only when no BackImg was passed in. Otherwise the
        ' given image is adjusted.
        If BackPicFile <> "" And BackImg Is Nothing Then
            Dim licImg As New Aspose.Imaging.License
            licImg.SetLicense(LicenseFile)
            BackImg = Aspose.Imaging.Image.Load(BackPicFile)
        End If
        ' TryCast gives Nothing for a non-raster image, and the IsCached access then throws.
        rasterImg = TryCast(BackImg, Aspose.Imaging.RasterImage)
        If Not rasterImg.IsCached Then
            ' CacheData loads the pixels before the adjustments run. The adjustments change
            ' BackImg itself, since rasterImg is the same object.
            rasterImg.CacheData()
        End If
        ' The method applies brightness 80, contrast 5 and per-channel gamma; no blur is applied.
        rasterImg.AdjustBrightness(80)
        rasterImg.AdjustContrast(5)
        rasterImg.AdjustGamma(GammaRed, GammaGreen, GammaBlue)
        ' In a single-line If the part after the colon belongs to the If, so the grey JPEG
        ' conversion runs only when SavePath is given. It overwrites the saved file in place.
        If SavePath <> "" Then rasterImg.Save(SavePath) : If ToGray Then BmpToJpg(SavePath, SavePath, JpegQuality, True)
        Return BackImg
    End Function

End Class
