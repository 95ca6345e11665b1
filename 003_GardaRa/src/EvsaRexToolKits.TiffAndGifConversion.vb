' Converts and stamps multi-page images: it draws a logo and text onto TIFF pages, turns TIFF
' pages into GIF frames and GIF frames into TIFF pages, splits either format into one file per
' frame, and builds a GIF from a folder of images. Each routine loads the source, walks its frames
' with SelectActiveFrame over the first frame dimension, and copies each frame into a fresh
' Bitmap. That Bitmap then goes to shared class helpers (OverlayImgs, PrintText, CreateGif,
' CreateTiff, SaveImageToFile, BmpToJpg) or to an AnimatedGifEncoder. After each frame, progress
' is written to the shared ProgInfos string and Application.DoEvents runs. When IsVLD is False,
' each routine limits how many frames it processes or stamps.
Imports Gif.Components
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Math
Imports System.Runtime.InteropServices
Imports System.Web
Imports System.Windows.Forms

Partial Public Class EvsaRexToolKits

#Region "图像处理-Tiff"
    ''' <summary>
    ''' 添加logo水印图像到一个tiff图片中
    ''' (可设置多页tiff图片)
    ''' </summary>
    ''' <param name="InTifFile">输入原始图片（路径+名称）</param>
    ''' <param name="OutTiffFile">输出新图片（路径+名称）</param>
    ''' <param name="LogoFile">内含logo的图片（路径+名称）</param>
    Public Function AddLogoTextToTiff(InTifFile As String, OutTiffFile As String, Optional ByRef InTifImage As Image = Nothing, Optional LogoFile As String = "", Optional LogoImg As Image = Nothing, Optional TextForPrint As String = "", Optional Opacity As Single = 1.0, Optional Logox As Integer = 0, Optional Logoy As Integer = 0, Optional LogoW As Integer = 0, Optional LogoH As Integer = 0, Optional Textx As Integer = 0, Optional Texty As Integer = 0, Optional FontName As String = "微软雅黑", Optional Fontize As Integer = 40, Optional Red As Integer = 255, Optional Green As Integer = 255, Optional Blue As Integer = 255, Optional FontBold As Boolean = True, Optional IsCutOut As Boolean = False, Optional RotAngle As Single = 0, Optional IsVLD As Boolean = False, Optional CompressMode As Integer = 1, Optional ByRef NoTip As Boolean = False, Optional ToGray As Boolean = False, Optional CompressModeVakue As String = "0-none,1-lwz,2-ct3,3-ct4,4-rle") As Image
        ' InTiff is opened only to read the size and page count. It is disposed once every page
        ' has been copied, which releases the file lock that Image.FromFile holds.
        Dim InTiff As Image
        InTiff = Image.FromFile(InTifFile)
        Dim w, h, iPageCount As Integer
        w = InTiff.Width '该参数为TIF的宽
        h = InTiff.Height '该参数为TIF的高
        iPageCount = InTiff.GetFrameCount(FrameDimension.Page) '该参数为页数
        Dim BufByte() As Byte
        ' Pages are decoded from an in-memory copy of the file, so PPxc never locks InTifFile.
        ' This is what lets the input be deleted later when the output path is the same. The
        ' stream must stay alive while PPxc is used.
        BufByte = File.ReadAllBytes(InTifFile)
        Dim ms = New MemoryStream(BufByte)
        Dim PPxc As Bitmap = CType(Image.FromStream(ms), System.Drawing.Bitmap)
        Dim fd As New FrameDimension(PPxc.FrameDimensionsList(0))
        ' This is the first character of the output path, for example "D" for "D:\out\a.tif". It
        ' is only handed to ShowDiskFullReport when the final flush reports a full disk.
        Dim Drive As String = OutTiffFile.Substring(0, 1)
        Dim ImgArray(iPageCount - 1) As Image
        ' A non-empty LogoFile replaces any LogoImg passed in.
        If LogoFile <> "" Then
            LogoImg = Image.FromFile(LogoFile)
        End If
        Dim RetX, RetY As Integer
        ' The logo is resized only when LogoW is positive. LogoH is passed through unchanged.
        If LogoImg IsNot Nothing And LogoW > 0 Then
            Dim bmp1 = ZoomImg("", LogoW, LogoH, 1.0, 255, LogoImg, "", False, 80, False, False, False, False)
            LogoImg = bmp1
        End If
        For i As Integer = 0 To iPageCount - 1
            PPxc.SelectActiveFrame(fd, i)
            ' Each page is redrawn into a new default-format Bitmap because Graphics.FromImage
            ' cannot draw onto indexed-format frames, which TIFF pages often use.
            Dim bmp As New Bitmap(PPxc.Width, PPxc.Height)
            Dim graph As Graphics
            graph = Graphics.FromImage(bmp)
            graph.DrawImage(PPxc, New Rectangle(0, 0, PPxc.Width, PPxc.Height))
            ' With IsVLD True every page is stamped. Otherwise only pages with i <= iPageCount / 2
            ' are stamped, using floating division. For 5 pages the limit is 2.5, so pages 0–2 are
            ' stamped and pages 3–4 are copied unchanged. For 4 pages the limit is 2, so pages 0–2
            ' are stamped.
            If IsVLD = True Or (IsVLD = False And i <= iPageCount / 2) Then
                If LogoImg IsNot Nothing Then
                    ' The logo is placed at Logox, Logoy at its own size, which may have been
                    ' resized above. The result replaces the page bitmap.
                    bmp = OverlayImgs("", Logox, Logoy, LogoImg.Width, LogoImg.Height, "", bmp, LogoImg, 80, "", False, Opacity, False, False, False, False, False, "0-1")
                End If
                If TextForPrint <> "" Then
                    ' Rotated or cut-out text goes through PrintText, and plain text goes through
                    ' PrintOpacityText. In both cases Opacity is scaled to 0–255, so an Opacity of
                    ' 0.5 is passed as 127.5.
                    If RotAngle <> 0 Or IsCutOut Then
                        bmp = PrintText("", TextForPrint, Textx, Texty, FontName, Fontize, Red, Green, Blue, 255 * Opacity, IsCutOut, FontBold, False, False, False, 0, 255, 255, 255, 255 * Opacity, False, 255 * Opacity, 255, 255, 255, RotAngle, bmp, True, "", False, False, False, "0-255", "正值顺时针，负值逆时针", 80, False)
                    Else
                        bmp = PrintOpacityText("", TextForPrint, Textx, Texty, FontName, Fontize, Red, Green, Blue, FontBold, False, False, False, RetX, RetY, 255 * Opacity, "", bmp, True, "0-255", 80, False)
                    End If
                End If
            End If
            ' Every processed page is held in memory before any output is written, so memory use
            ' grows with the page count.
            ImgArray(i) = bmp
            ProgInfos = i + 1 & "/" & iPageCount
            Application.DoEvents()
        Next i
        InTiff.Dispose()
        InTiff = Nothing
        Dim str As String = ""
        Dim Savems2 = New MemoryStream()
        Dim EPS As EncoderParameters = New EncoderParameters(2)
        Dim Tiff As Image

        ' The executable's folder holds the temporary ToGray.bmp used for grayscale pages.
        Dim sPath As String = System.IO.Path.GetDirectoryName(Application.ExecutablePath)
        If CompressMode = 0 Then
            EPS.Param(0) = New EncoderParameter(Encoder.Compression, EncoderValue.CompressionNone) '设置压缩
        ElseIf CompressMode = 1 Then
            EPS.Param(0) = New EncoderParameter(Encoder.Compression, EncoderValue.CompressionLZW)
        ElseIf CompressMode = 2 Then
            EPS.Param(0) = New EncoderParameter(Encoder.Compression, EncoderValue.CompressionCCITT3)
        ElseIf CompressMode = 3 Then
            EPS.Param(0) = New EncoderParameter(Encoder.Compression, EncoderValue.CompressionCCITT4)
        ElseIf CompressMode = 4 Then
            EPS.Param(0) = New EncoderParameter(Encoder.Compression, EncoderValue.CompressionRle)
        End If
        EPS.Param(1) = New EncoderParameter(Encoder.SaveFlag, EncoderValue.MultiFrame)
        ' The comparison is case-insensitive on full paths. When input and output are the same
        ' file, the input is deleted first. From this statement on, On Error Resume Next stays
        ' active, so later runtime errors are skipped instead of raised.
        If String.Compare(System.IO.Path.GetFullPath(InTifFile), System.IO.Path.GetFullPath(OutTiffFile), True) = 0 Then
            On Error Resume Next
            Kill(InTifFile)
        End If
        ' The first page is saved as TIFF into memory, reloaded and written to start the output
        ' file; every later page is appended (SaveTiffPage).
        Dim MybmpH As Image = ImgArray(0)
        ' Savems2 backs the reloaded Tiff image, so it is disposed only after the final flush.
        MybmpH.Save(Savems2, Imaging.ImageFormat.Tiff)
        Tiff = Image.FromStream(Savems2)
        ' Only this first call receives OutTiffFile. The calls inside the loop pass just the open
        ' Tiff and the next page.
        SaveTiffPage(Tiff, Tiff, CompressMode, OutTiffFile)
        For i As Long = 1 To iPageCount - 1
            EPS.Param(1) = New EncoderParameter(Encoder.SaveFlag, EncoderValue.FrameDimensionPage)
            ' Grayscale conversion applies only to pages from index 1 onward, because page 0 has
            ' already been written. Each page is saved to ToGray.bmp, converted in place by
            ' BmpToJpg and reloaded.
            If ToGray = True Then
                ImgArray(i).Save(sPath & "/ToGray.bmp")
                If sPath = "" Then sPath = System.IO.Path.GetDirectoryName(Application.ExecutablePath)
                BmpToJpg(sPath & "/ToGray.bmp", sPath & "/ToGray.bmp", 98, True)
                ImgArray(i) = Image.FromFile(sPath & "/ToGray.bmp")
            End If
            On Error Resume Next
            SaveTiffPage(Tiff, ImgArray(i), CompressMode)
            ProgInfos = i & "/" & iPageCount
            Application.DoEvents()
        Next
        MybmpH.Dispose()
        MybmpH = Nothing
        '更新该图片文件的所有信息，很重要，否则不太兼容
        Dim Epsx As New EncoderParameters(1)
        Epsx.Param(0) = New EncoderParameter(Encoder.SaveFlag, EncoderValue.Flush)
        ' Executing On Error Resume Next inside the loop resets Err each pass, so Err.Number
        ' reflects only the latest SaveAdd. Error 61 is the disk-full error. The loop repeats
        ' while it persists, and ends when ShowDiskFullReport returns True or NoTip becomes True.
        Do
            On Error Resume Next
            Tiff.SaveAdd(Epsx)
            If Err.Number = 61 And NoTip = False Then
                If ShowDiskFullReport(Drive, NoTip) Then Exit Do
            End If
        Loop While Err.Number = 61 And NoTip = False
        Tiff.Dispose()
        Tiff = Nothing
        Savems2.Dispose()
        Savems2 = Nothing
    End Function
#End Region

#Region "转换-tif->gif"
    ''' <summary>
    ''' Turns the TIFF's pages into animated GIF frames by passing each page to CreateGif along with
    ''' the shared AGE encoder.
    ''' </summary>
    Public Function ConvertTiffToGif(TifFile As String, OutGifFile As String, BackCanvas As String, Optional Repeat As Integer = 0, Optional Delay As Integer = 500, Optional IsVLD As Boolean = False, Optional ByRef NoTip As Boolean = False, Optional ToGray As Boolean = False, Optional Quality As Integer = 80) As Boolean
        Dim InTiff As Image
        InTiff = Image.FromFile(TifFile)
        Dim w, h, iPageCount As Integer
        w = InTiff.Width '该参数为TIF的宽
        h = InTiff.Height '该参数为TIF的高
        iPageCount = InTiff.GetFrameCount(FrameDimension.Page) '该参数为页数
        Dim ToPage As Integer
        If ToPage >= iPageCount Then ToPage = iPageCount
        ' When IsVLD is False, at most 10 pages are used. The cap is applied again below after the
        ' count is re-read from the memory copy.
        If IsVLD = False And iPageCount >= 10 Then iPageCount = 10
        Dim BufByte() As Byte
        BufByte = File.ReadAllBytes(TifFile)

        Dim ms = New MemoryStream(BufByte)
        Dim PPxc As Bitmap = CType(Image.FromStream(ms), System.Drawing.Bitmap)
        Dim fd As New FrameDimension(PPxc.FrameDimensionsList(0))
        iPageCount = PPxc.GetFrameCount(fd)
        If IsVLD = False And iPageCount >= 10 Then iPageCount = 10
        ' ToPage holds the full page count and serves only as the progress denominator. Capped at
        ' 10 pages of 25, the last report reads "10/25".
        ToPage = PPxc.GetFrameCount(fd)
        ' AGE is not declared locally, so this assigns a fresh encoder to a member shared by the
        ' class.
        AGE = New AnimatedGifEncoder
        Dim w1, h1, i As Integer
        Dim FrameNo As Integer
        Dim ImgArray() As Image
        For i = 0 To iPageCount - 1
            PPxc.SelectActiveFrame(fd, i)
            Dim bmp As New Bitmap(PPxc.Width, PPxc.Height)
            Dim graph As Graphics
            graph = Graphics.FromImage(bmp)
            graph.DrawImage(PPxc, New Rectangle(0, 0, PPxc.Width, PPxc.Height))
            ' w1 and h1 hold the largest width and height seen so far. For frames of 800x600 and
            ' then 640x900, they become 800 and 900 after the second frame. Each CreateGif call
            ' sees only the maxima up to its own frame.
            If w1 < bmp.Width Then w1 = bmp.Width
            If h1 < bmp.Height Then h1 = bmp.Height
            ' Grayscale is done by writing the frame to ToGray.bmp, converting it in place with
            ' BmpToJpg and reloading it as the frame.
            If ToGray = True Then
                If AppPath = "" Then AppPath = System.IO.Path.GetDirectoryName(Application.ExecutablePath)
                bmp.Save(AppPath & "/ToGray.bmp")
                bmp.Dispose()
                bmp = Nothing
                BmpToJpg(AppPath & "/ToGray.bmp", AppPath & "/ToGray.bmp", 98, True)
                bmp = Image.FromFile(AppPath & "/ToGray.bmp")
            End If
            ' The boolean argument is True only on the last pass. With iPageCount capped at 10,
            ' that is i = 9.
            Call CreateGif(AGE, OutGifFile, BackCanvas, Repeat, Delay, "", "", "", "*", bmp, FrameNo, True, ((i = iPageCount - 1) Or (IsVLD = False And i >= 10)), NoTip, True, w1, h1, ImgArray, False, False, False)
            ProgInfos = i + 1 & "/" & ToPage
            Application.DoEvents()
        Next i
        InTiff.Dispose()
        InTiff = Nothing
    End Function
#End Region

#Region "转换-gif->tiff"
    ''' <summary>
    ''' Gif动画转Tiff多页图片
    ''' </summary>
    ''' <param name="GifFile">输入GIF图片（路径+名称）</param>
    ''' <param name="OutTiffFile">输出TIF图片（路径+名称）</param>
    ''' <param name="CompressLevel">压缩级别，目前支持没有压缩、LZW压缩及csitt3压缩等方式,0-none,1-lwz,2-ct3,3-ct4,4-rle</param>
    ''' <param name="IsVLD">是否显示全部帧</param>
    Public Function ConvertGifToTiff(GifFile As String, OutTiffFile As String, Optional CompressLevel As Integer = 1, Optional ByVal IsVLD As Boolean = False, Optional ByRef NoTip As Boolean = False) As Boolean
        Dim PPxc As Bitmap = New Bitmap(GifFile) '将多帧gif装载到image 
        Dim Started As Boolean
        Dim fd As New FrameDimension(PPxc.FrameDimensionsList(0))
        ' There is one untyped slot per GIF frame. Each frame is copied out by constructing a
        ' Bitmap from PPxc while that frame is active.
        Dim fixBmps(PPxc.GetFrameCount(fd) - 1) '创建一个 由单个图片组成的数组 
        Dim MybmpH As Image
        Dim Iamt = fixBmps.Count
        For i As Integer = 0 To Iamt - 1
            PPxc.SelectActiveFrame(fd, i)
            fixBmps(i) = New Bitmap(PPxc) '从多页中分解出单张
            ProgInfos = i + 1 & "/" & Iamt
            ' MybmpH and Started carry state between the CreateTiff calls for the same output. The
            ' last-frame flag is set on the final frame, or at i = 5 when IsVLD is False. This
            ' matches the Exit For below, so that output has at most 6 pages.
            CreateTiff(MybmpH, "", OutTiffFile, fixBmps(i), Started, "", IsVLD, "*", CompressLevel, ((i = Iamt - 1) Or (IsVLD = False And i >= 5)), NoTip, False, 80, False, False, "0-None,1-LZW,2-CT3,3-CT4,4-RLE")
            If IsVLD = False And i >= 5 Then Exit For
        Next i
    End Function
#End Region

#Region "分离Tiff多页图片的各个帧"
    ''' <summary>
    ''' 分离Tiff多页图片的各个帧（分离Tiff多页图片的各个帧）
    ''' </summary>
    ''' <param name="TifFile">Tif图片（路径+名称）</param>
    ''' <param name="SavePath">保存路径</param>
    ''' <param name="SaveFile">保存名称</param>
    ''' <param name="Ext">分离出来的图片保存格式,可选值包括bmp、jpg、gif等</param>
    ''' <param name="JpegQuality">Jpeg图片保存质量,默认80</param>
    Public Function SplitTiff(TifFile As String, SavePath As String, SaveFile As String, Optional Ext As String = "jpg", Optional JpegQuality As Integer = 80, Optional ByRef NoTip As Boolean = True, Optional IsVLD As Boolean = False, Optional ToGray As Boolean = False, Optional Startpage As Integer = 1, Optional EndPage As Integer = 0) As Integer
        ' TIF is used only to read the page count for range checks. Every early return disposes it
        ' to release the file.
        Dim TIF As Image
        TIF = Image.FromFile(TifFile)
        Dim w, h, iPageCount As Integer
        w = TIF.Width '该参数为TIF的宽 
        h = TIF.Height '该参数为TIF的高 
        iPageCount = TIF.GetFrameCount(FrameDimension.Page) '该参数为页数
        ' Startpage is 1-based. An out-of-range start, or a start after the end, returns -1.
        If Startpage < 1 Or Startpage > iPageCount Then
            TIF.Dispose() : TIF = Nothing
            Return -1
        End If
        ' An EndPage of 0, or one beyond the last page, means the last page. With 8 pages,
        ' Startpage 3 and EndPage 0, page indices 2–7 are saved.
        If EndPage <= 0 Or EndPage > iPageCount Then EndPage = iPageCount
        If Startpage > EndPage Then
            TIF.Dispose() : TIF = Nothing : Return -1
        End If
        Dim BufByte() As Byte
        BufByte = File.ReadAllBytes(TifFile)
        Dim ms = New MemoryStream(BufByte)
        Dim PPxc As Bitmap = CType(Image.FromStream(ms), System.Drawing.Bitmap)
        Dim fd As New FrameDimension(PPxc.FrameDimensionsList(0))
        Dim Drive As String = SavePath.Substring(0, 1)
        Dim i, j As Integer
        ' All pages are walked, but only those in range are saved. j counts the files written.
        For i = 0 To iPageCount - 1 '遍历所有页 
            If i >= Startpage - 1 And i <= EndPage - 1 Then
                j += 1
                PPxc.SelectActiveFrame(fd, i)
                Dim bmp As New Bitmap(PPxc.Width, PPxc.Height)
                Dim graph As Graphics
                graph = Graphics.FromImage(bmp)
                graph.DrawImage(PPxc, New Rectangle(0, 0, PPxc.Width, PPxc.Height))
                ' File names use the 0-based page index, not j, so page 3 of "scan" becomes
                ' scan_2.jpg.
                SaveImageToFile(bmp, SavePath & "/" & SaveFile & "_" & i & "." & Ext, JpegQuality, NoTip, ToGray, False, False, False)
            End If
            ProgInfos = i + 1 & "/" & iPageCount
            ' Without IsVLD, the loop stops once j reaches half the total page count. For 7 pages
            ' the limit is 3.5, so it stops after the 4th saved page.
            If IsVLD = False And j >= iPageCount / 2 Then Exit For
            Application.DoEvents()
        Next i
        TIF.Dispose()
        TIF = Nothing
        Return j
    End Function
#End Region

#Region "转换-分离Gif所有帧"
    ''' <summary>
    ''' 分离gif的所有帧
    ''' </summary>
    ''' <param name="Gif">输入的gif图片文件</param>
    ''' <param name="SavePath">分离后的保存路径</param>
    ''' <param name="SaveName">分离后的保存前缀名(形式为前缀_帧序号.保存后缀)</param>
    ''' <param name="SaveExt">分离后的保存后缀名</param>
    Public Function SplitGif(Gif As String, SavePath As String, SaveName As String, Optional SaveExt As String = "jpg", Optional IsVLD As Boolean = False, Optional Quality As Integer = 80, Optional Startpage As Integer = 1, Optional EndPage As Integer = 0, Optional Togray As Boolean = False, Optional ByRef NoTip As Boolean = False) As Integer
        Dim PPxc As Bitmap = New Bitmap(Gif) '将多帧gif装载到image 
        Dim fd As New FrameDimension(PPxc.FrameDimensionsList(0))
        Dim fixBmps(PPxc.GetFrameCount(fd) - 1) '创建一个 由单个图片组成的数组 
        Dim Iamt = fixBmps.Count
        ' The range is normalised as in SplitTiff, but an invalid range here returns 0 rather than
        ' -1.
        If EndPage <= 0 Or EndPage > Iamt Then EndPage = Iamt
        If Startpage < 1 Or Startpage > Iamt Or Startpage > EndPage Then
            PPxc.Dispose()
            PPxc = Nothing
            Return 0
        End If
        ' This first pass copies only the frames in range. All other slots stay Nothing and are
        ' never touched by the save loop.
        For i As Integer = 0 To fixBmps.Count - 1
            If i >= Startpage - 1 And i <= EndPage - 1 Then
                PPxc.SelectActiveFrame(fd, i)
                fixBmps(i) = New Bitmap(PPxc) '从多页中分解出单张
            Else
                fixBmps(i) = Nothing
            End If
        Next
        On Error Resume Next
        System.IO.Directory.CreateDirectory(SavePath)
        Dim j As Integer
        For i As Integer = 0 To fixBmps.Count - 1
            If i >= Startpage - 1 And i <= EndPage - 1 Then
                j += 1
                ' Each frame is saved and then disposed immediately, so only unsaved copies remain
                ' in memory.
                SaveImageToFile(fixBmps(i), SavePath & "/" & SaveName & "_" & i & "." & SaveExt, Quality, NoTip, False, False, False, False)
                fixBmps(i).dispose()
                fixBmps(i) = Nothing
                ' Grayscale is applied afterwards, converting the saved file in place with the
                ' same Quality.
                If Togray = True Then
                    BmpToJpg(SavePath & "/" & SaveName & "_" & i & "." & SaveExt, SavePath & "/" & SaveName & "_" & i & "." & SaveExt, Quality, True)
                End If
                ' Without IsVLD, the loop stops when j exceeds 10, so at most 11 frames are saved.
                If IsVLD = False And j > 10 Then Exit For
            End If
        Next
        Return j
    End Function
#End Region
    ''' <summary>
    ''' 将文件夹内包含的图片合并为一个gif动画
    ''' </summary>
    ''' <param name="sOutGifFile">输出的动画文件</param>
    ''' <param name="Repeat">循环次数，默认为0--不循环</param>
    ''' <param name="Delay">播放延迟时间</param>
    ''' <param name="IsVLD">是否全部图片参与合并，否则只取前5帧</param>
    ''' <param name="NoTip">出现问题时是否显示提示界面</param>
    ''' <returns>Boolean</returns>
    Public Function CreateGifFromFold(sOutGifFile As String, BackCanvas As String, InputFold As String, Optional Repeat As Integer = 0, Optional Delay As Integer = 500, Optional ExtType As String = "*", Optional IsVLD As Boolean = False, Optional ByRef NoTip As Boolean = False, Optional OverWrite As Boolean = False, Optional ByRef Suc As Boolean = False) As Boolean
        ' Builds a GIF from the images in a folder. Frames smaller than the largest image are
        ' centred on BackCanvas, which is resized to that largest width and height.
        Dim sInputFold As String, i As Long, iFile As Long, Files() As String, Files0 As String, ImgArray() As Image, w As Integer, h As Integer
        Dim IsFirst As Boolean = True, rw As Integer, bw As Integer, rh As Integer, bh As Integer, fw As Integer, fh As Integer
        Dim ms As Boolean = True
        ' This local encoder hides the class-level AGE used by ConvertTiffToGif. It is started on
        ' the output file before the folder is checked.
        Dim AGE As New AnimatedGifEncoder
        AGE.Start(sOutGifFile)
        AGE.SetDelay(Delay)
        AGE.SetRepeat(Repeat)
        Dim BackImg As Image
        Dim CurFrame As Long
        ' Dir with vbDirectory returns a non-empty name only when the folder exists.
        If InputFold <> "" And Dir(InputFold, vbDirectory) <> "" Then
            Files = GetFiles(InputFold, iFile, ExtType, False)
            iFile = Files.Length
            ReDim ImgArray(0 To iFile - 1)
            For i = 0 To iFile - 1
                ' CurFrame counts the images actually loaded. Without IsVLD the loop exits after i
                ' = 5, so CurFrame is 6. iFile is then set to CurFrame so the second loop reads
                ' only loaded slots.
                CurFrame += 1
                ImgArray(i) = Image.FromFile(Files(i))
                On Error Resume Next
                If w < ImgArray(i).Width Then w = ImgArray(i).Width
                On Error Resume Next
                If h < ImgArray(i).Height Then h = ImgArray(i).Height
                ProgInfos = i & "/" & iFile
                Application.DoEvents()
                If IsVLD = False And i >= 5 Then Exit For
            Next
            iFile = CurFrame
            BackImg = Image.FromFile(BackCanvas)
            ' The background is resized to the largest loaded width and height, so every frame
            ' fits inside it.
            Dim bmp1 = ZoomImg("", w, h, 1.0, 255, BackImg, "", False, 80, False, False, False, False)
            BackImg = bmp1
            For i = 0 To iFile - 1
                On Error Resume Next
                fw = ImgArray(i).Width
                On Error Resume Next
                fh = ImgArray(i).Height
                ' These are the centring offsets, stored as Integers with VB rounding. With w =
                ' 801 and fw = 600, (801 − 600) / 2 = 100.5, which is stored as 100.
                rw = (w - fw) / 2
                rh = (h - fh) / 2
                If rw <> 0 Or rh <> 0 Then
                    ' Cloning gives each composite a clean background, so one frame's pixels never
                    ' appear in the next.
                    Dim MysImg As Image = BackImg.Clone
                    bmp1 = OverlayImgs("", rw, rh, fw, fh, "", MysImg, ImgArray(i), 80, "", False, 1.0, False, False, False, False, False, "0-1")
                    MysImg = bmp1
                    AGE.AddFrame(MysImg)
                    MysImg.Dispose()
                    MysImg = Nothing
                Else
                    ' A frame already at the full size is added without compositing.
                    AGE.AddFrame(ImgArray(i))
                End If
                ProgInfos = i + 1 & "/" & iFile
                Application.DoEvents()
            Next
            ' Finish completes the GIF file.
            AGE.Finish()
        End If
        AGE = Nothing
    End Function
End Class
