' Converts image files to PDF pages, copies an image through a BMP file, filters all or part of an
' image with Aspose.Imaging, builds a Bitmap from bytes, and merges PDF files, optionally one
' output per subfolder. Background work hands its inputs over through shared Thread* fields:
' ThreadMergePdfs fills them and starts a thread whose entry method reads them back, stores the
' outcome in MulDosResult and sets ThreadHasExit. Progress text goes to ProgInfos. Each save traps
' VB error 61 (disk full) and asks ShowDiskFullReport whether to give up or retry.
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.CompilerServices
Imports Aspose.Words
Imports Aspose.Pdf
Imports Aspose.Slides
Imports Aspose.Cells
Imports System.Drawing
Imports Aspose.Imaging
Imports Aspose.Imaging.ImageOptions
Imports Aspose.Imaging.FileFormats.Tiff
Imports Aspose.Imaging.FileFormats.Tiff.Enums
Imports Aspose.Imaging.ImageFilters.FilterOptions
Imports ThoughtWorks.QRCode.Codec
Imports System.Threading


Imports System.Web
Imports Microsoft.Win32, Aspose.BarCode, Aspose.BarCode.SaveOptions
Imports Aspose.Imaging.FileFormats.Ico

Partial Public Class EvsaRexToolKits

#Region "图片转Pdf"
    ''' <summary>
    ''' Lays each image out as one PDF page the same size as the image, either one PDF per image
    ''' into a folder or every image into one file. NoTip is ByRef, so a caller that passes a
    ''' variable learns whether disk-full prompting was turned off during the run.
    ''' </summary>
    Public Function ConvertImagesToPdf(ByVal InputImageFiles As String,
                                       ByVal OutPdfFileOrPath As String,
                                       ByVal PdfLicense As String,
                                       Optional ByVal EachImgAsOnePdf As Boolean = False,
                                       Optional ByRef IsVLD As Boolean = False,
                                       Optional ByRef NoTip As Boolean = False,
                                       Optional DelAfter As Boolean = False,
                                       Optional OverWrite As Boolean = True,
                                       Optional Separator As String = "()") As Boolean
        Dim AsposeLic As New Aspose.Pdf.License()
        AsposeLic.SetLicense(PdfLicense)
        ' The Replace below removes any line feed the split leaves on a path. HasFiles is the
        ' upper bound, not the count: three paths give HasFiles = 2, so the loop visits 0..2 and
        ' progress reads "1/3", "2/3", "3/3".
        Dim Fs() As String = InputImageFiles.Split(vbCrLf)
        Dim HasFiles As Integer = Fs.GetUpperBound(0)
        If EachImgAsOnePdf Then
            Dim PdfSavePath As String
            For i As Integer = 0 To HasFiles
                Dim pdfdoc As New Aspose.Pdf.Document()
                Dim pathimg As String = Fs(i).Replace(vbLf, "")
                Dim imgs As New Aspose.Pdf.ImageStamp(pathimg)
                Dim imgW As Integer = imgs.Width
                Dim imgH As Integer = imgs.Height
                pdfdoc.Pages.Add()
                ' Sizing the page to the stamp's Width and Height, with both indents set to 0,
                ' makes the image fill the page exactly.
                pdfdoc.Pages(1).SetPageSize(imgW, imgH)
                imgs.XIndent = 0 : imgs.YIndent = 0 : imgs.Background = 0
                pdfdoc.Pages(1).AddStamp(imgs)
                ProgInfos = "图片转Pdf中..." & (i + 1) & "/" & HasFiles + 1
                ' In this mode OutPdfFileOrPath is a folder: "D:\out" with image "a.jpg" gives
                ' "D:\out\a.pdf".
                PdfSavePath = OutPdfFileOrPath & "\" & System.IO.Path.GetFileNameWithoutExtension(pathimg) & ".pdf"
                If Not OverWrite Then PdfSavePath = GetSameNewname(PdfSavePath, Separator)
' Once On Error Resume Next runs, it stays in force for the rest of the procedure, so later
' failures, including on the next images, are skipped rather than raised.
REDO1:
                On Error Resume Next
                pdfdoc.Save(PdfSavePath)
                ' A disk-full error is retried only while NoTip is False. ShowDiskFullReport
                ' receives the drive letter, the first character of the path. If it returns True,
                ' NoTip is set and this save is abandoned, so later disk-full errors are no longer
                ' retried. Otherwise control jumps back and saves again.
                If Err.Number = 61 And Not NoTip Then
                    If ShowDiskFullReport(PdfSavePath.Substring(0, 1), NoTip) Then
                        NoTip = True : GoTo Redospbc
                    Else
                    End If
                    GoTo REDO1
                End If
Redospbc:
                ' The document is disposed whether or not the save succeeded.
                pdfdoc.Dispose() : pdfdoc = Nothing : imgs = Nothing
                If DelAfter Then
                    ' Runs only after this image's PDF has been saved or abandoned. A failed
                    ' delete is ignored.
                    On Error Resume Next : Kill(pathimg)
                End If
                ' When IsVLD is False the loop leaves after index 5, so at most six images are
                ' converted.
                If Not IsVLD And i >= 5 Then Exit For
                ' Lets the UI thread handle pending messages between images, since the conversion
                ' runs on the caller's thread.
                Application.DoEvents()
            Next
        Else
            ' Single-file mode: one document collects every image, and image i goes onto page i +
            ' 1 because Pages is 1-based.
            Dim pdfdoc As New Aspose.Pdf.Document()
            For i As Integer = 0 To HasFiles
                Dim pathimg As String = Fs(i).Replace(vbLf, "")
                Dim imgs As New Aspose.Pdf.ImageStamp(pathimg)
                Dim imgW As Integer = imgs.Width
                Dim imgH As Integer = imgs.Height
                pdfdoc.Pages.Add()
                pdfdoc.Pages(i + 1).SetPageSize(imgW, imgH)
                imgs.XIndent = 0 : imgs.YIndent = 0 : imgs.Background = 0
                pdfdoc.Pages(i + 1).AddStamp(imgs)
                ProgInfos = "图片转Pdf中..." & (i + 1) & "/" & HasFiles + 1
                imgs = Nothing
                If DelAfter Then
                    On Error Resume Next : Kill(pathimg)
                End If
                If Not IsVLD And i >= 5 Then Exit For
                Application.DoEvents()
            Next
            ' Here OutPdfFileOrPath is the full output file path, not a folder.
            If Not OverWrite Then OutPdfFileOrPath = GetSameNewname(OutPdfFileOrPath, Separator)
REDO2:
            On Error Resume Next
            pdfdoc.Save(OutPdfFileOrPath)
            If Err.Number = 61 And Not NoTip Then
                If ShowDiskFullReport(OutPdfFileOrPath.Substring(0, 1), NoTip) Then
                    NoTip = True : GoTo Redospbc2
                Else
                End If
                GoTo REDO2
            End If
Redospbc2:
            pdfdoc.Dispose() : pdfdoc = Nothing
        End If
        ' Every path through the method that reaches this line returns True, including abandoned
        ' saves.
        Return True
    End Function
#End Region
#Region "图片转黑白灰"
    ''' <summary>
    ''' Loads InputFile when no image is passed in, writes the image as temp.bmp beside the
    ''' executable, and reloads it from that file. The reloaded image replaces the ByRef InputImg
    ''' and is also returned. It is passed to SaveImageToFile only when OutFile is non-empty.
    ''' </summary>
    Private Function ConvertImageToGray(ByVal InputFile As String,
                                        ByVal OutFile As String,
                                        Optional ByRef InputImg As System.Drawing.Image = Nothing,
                                        Optional JpegQuality As Integer = 80,
                                        Optional ByRef NoTip As Boolean = True) As System.Drawing.Image
        If InputImg Is Nothing Then InputImg = System.Drawing.Image.FromFile(InputFile)
        Dim BinPath As String = System.IO.Path.GetDirectoryName(Application.ExecutablePath)
        InputImg.Save(BinPath & "\temp.bmp")
        InputImg = System.Drawing.Image.FromFile(BinPath & "\temp.bmp")
        If OutFile <> "" Then SaveImageToFile(InputImg, OutFile, JpegQuality, NoTip, False, False, False, False)
        Return InputImg
    End Function
#End Region
#Region "多线程图片裁剪"
    ''' <summary>
    ''' Thread entry for region cropping: it reads the Thread* fields, which must be filled before
    ''' the thread starts, and runs MulDrawPicZone on them. It stores the result in MulDosResult and
    ''' then raises ThreadHasExit, so a poller must check the flag before reading the result.
    ''' </summary>
    Private Function ThreadForImageMulCut() As Integer
        MulDosResult = MulDrawPicZone(ThreadFile, ThreadSavepath, ThreadSavename, ThreadExt, ThreadCropRange, Nothing, ThreadCutPercentMode, ThreadQuality, ThreadNoTip, ThreadTogray)
        ThreadHasExit = True : Return MulDosResult
    End Function
#End Region
#Region "线程合并或者线程合并pdf"
    ''' <summary>
    ''' Thread entry for PDF merging: it passes the Thread* values set by ThreadMergePdfs to
    ''' MergeOrThreadMergePdfs. ThreadHasExit is set only after the merge returns, and MulDosResult
    ''' then holds its "files:folders" string.
    ''' </summary>
    Private Function ThreadMergeOrThreadMergePdf() As String
        MulDosResult = MergeOrThreadMergePdfs(ThreadInputPdfs,
                                                           ThreadOutPutPdf,
                                                           ThreadLincensFile,
                                                           ThreadHasMegerdFiles,
                                                           ThreadMergePdfDoc,
                                                           ThreadVLD,
                                                           ThreadNoTip,
                                                           ThreadFromFold,
                                                           ThreadSavepath,
                                                           ThreadFromInputFolder,
                                                           ThreadIncludeSubFolders,
                                                           ThreadEachSubFolderAsSingleOutPdf,
                                                           ThreadHasMegeredFolds)
        ThreadHasExit = True : Return MulDosResult
    End Function
#End Region
#Region "Img对象通用"
    ''' <summary>
    ''' Applies one Aspose.Imaging filter to the whole image or to a rectangle, then optionally
    ''' saves it. BlurMethod is matched by substring first, so the default text, which names every
    ''' method, selects the median filter. The numeric codes differ by mode: "1" to "6" for the
    ''' whole image, but "0" to "5" for a rectangle.
    ''' </summary>
    Public Function GaussianBlurImageByAspose(ByVal ImgFile As String, ByVal LicenseFile As String, ByVal SaveToFile As String,
                                                ByVal BlurX As Single, ByVal BlurY As Single, ByVal BlurW As Single, ByVal BlurH As Single,
                                                Optional ByVal BlurRadius As Integer = 5,
                                                Optional ByVal GammaOrmSoothValue As Single = 4.0F,
                                                Optional ByVal MotionWienerLength As Single = 10,
                                                Optional ByVal MotionWienermSoothValue As Single = 1.0F,
                                                Optional ByVal MotionWienermDegree As Single = 90.0F,
                                                Optional ByVal BlurMethod As String = "median|bilateral|gaussianblur|gausswiener|motionwiener|sharpen",
                                                Optional ByVal UnitPercentMode As Boolean = True,
                                                Optional ByVal BlurWholeImage As Boolean = False,
                                                Optional ByRef Img As Aspose.Imaging.Image = Nothing,
                                                Optional JpegQuality As Integer = 80,
                                                Optional ByRef NoTip As Boolean = False,
                                                Optional ToGray As Boolean = False) As System.Drawing.Image
        Dim AsposeLic As New Aspose.Imaging.License()
        AsposeLic.SetLicense(LicenseFile)
        If Img Is Nothing Then Img = Aspose.Imaging.Image.Load(ImgFile) '按文件
        ' The filters need a RasterImage, so the loaded image is cast to one.
        Dim imgx As RasterImage = TryCast(Img, RasterImage)
        If BlurWholeImage Then '模糊整张图
            If BlurMethod.Contains("median") Or BlurMethod = "1" Then '中值
                imgx.Filter(imgx.Bounds, New MedianFilterOptions(BlurRadius))
            ElseIf BlurMethod.Contains("bilateral") Or BlurMethod = "2" Then '双边
                imgx.Filter(imgx.Bounds, New BilateralSmoothingFilterOptions(BlurRadius))
            ElseIf BlurMethod.Contains("gaussianblur") Or BlurMethod = "3" Then '高斯模糊
                imgx.Filter(imgx.Bounds, New GaussianBlurFilterOptions(BlurRadius, GammaOrmSoothValue))
            ElseIf BlurMethod.Contains("gausswiener") Or BlurMethod = "4" Then '高斯维纳
                imgx.Filter(imgx.Bounds, New GaussWienerFilterOptions(BlurRadius, GammaOrmSoothValue))
            ElseIf BlurMethod.Contains("motionwiener") Or BlurMethod = "5" Then '动态维纳
                imgx.Filter(imgx.Bounds, New MotionWienerFilterOptions(MotionWienerLength, MotionWienermSoothValue, MotionWienermDegree))
            ElseIf BlurMethod.Contains("sharpen") Or BlurMethod = "6" Then '锐化
                imgx.Filter(imgx.Bounds, New SharpenFilterOptions(BlurRadius, GammaOrmSoothValue))
            End If
        Else '模糊矩形区域
            If UnitPercentMode Then
                ' In percent mode the four values are percentages of the image size, truncated by
                ' Int. For an 800×600 image, BlurX = 25 becomes 800 / 100 × 25 = 200 and BlurH =
                ' 50 becomes 300.
                BlurX = Int(Img.Width / 100 * BlurX) : BlurY = Int(Img.Height / 100 * BlurY)
                BlurW = Int(Img.Width / 100 * BlurW) : BlurH = Int(Img.Height / 100 * BlurH)
            End If
            ' The rectangle is (x, y, width, height) in pixels.
            Dim rect As New Aspose.Imaging.Rectangle(BlurX, BlurY, BlurW, BlurH)
            If BlurMethod.Contains("median") Or BlurMethod = "0" Then '中值
                imgx.Filter(rect, New MedianFilterOptions(BlurRadius))
            ElseIf BlurMethod.Contains("bilateral") Or BlurMethod = "1" Then '双边
                imgx.Filter(rect, New BilateralSmoothingFilterOptions(BlurRadius))
            ElseIf BlurMethod.Contains("gaussianblur") Or BlurMethod = "2" Then '高斯模糊
                imgx.Filter(rect, New GaussianBlurFilterOptions(BlurRadius, GammaOrmSoothValue))
            ElseIf BlurMethod.Contains("gausswiener") Or BlurMethod = "3" Then '高斯维纳
                imgx.Filter(rect, New GaussWienerFilterOptions(BlurRadius, GammaOrmSoothValue))
            ElseIf BlurMethod.Contains("motionwiener") Or BlurMethod = "4" Then '动态维纳
                imgx.Filter(rect, New MotionWienerFilterOptions(MotionWienerLength, MotionWienermSoothValue, MotionWienermDegree))
            ElseIf BlurMethod.Contains("sharpen") Or BlurMethod = "5" Then '锐化
                imgx.Filter(rect, New SharpenFilterOptions(BlurRadius, GammaOrmSoothValue))
            End If
        End If
        If SaveToFile <> "" Then
' If the disk-full prompt returns True, both saving and the optional JPEG step are skipped.
REDO:
            On Error Resume Next
            imgx.Save(SaveToFile)
            If Err.Number = 61 And Not NoTip Then
                If ShowDiskFullReport(SaveToFile.Substring(0, 1), NoTip) Then
                    GoTo SaveDone
                Else
                End If
            End If
            If ToGray Then
                On Error Resume Next
                ' When ToGray is set, the saved file is rewritten in place by BmpToJpg at
                ' JpegQuality. If that raises a disk-full error, control goes back to REDO, which
                ' repeats the whole save.
                BmpToJpg(SaveToFile, SaveToFile, JpegQuality, True)
            End If
            If Err.Number = 61 And Not NoTip Then GoTo REDO
        End If
SaveDone:
        ' The filtered image is exposed through AsposeImage and the ByRef Img. The function-name
        ' variable returned below is never assigned in this body, so the return value is Nothing.
        AsposeImage = Img
        Return GaussianBlurImageByAspose
    End Function
#End Region
#Region "ConvertByteArrayToImage"
    ''' <summary>
    ''' Builds a Bitmap from the byte array, passes it to SaveImageToFile with ToGray and
    ''' JpegQuality, and returns it. Errors from the save are ignored because On Error Resume Next
    ''' is in force.
    ''' </summary>
    Public Function GetImageFromByteArrayAndSaveToFile(ByRef ImageDataArray() As Byte, ByVal SaveToFile As String, Optional JpegQuality As Integer = 80, Optional ToGray As Boolean = False, Optional ByRef NoTip As Boolean = False) As System.Drawing.Image
        Dim ImgStream As New MemoryStream()
        On Error Resume Next
        ImgStream.Write(ImageDataArray, 0, ImageDataArray.Length)
        On Error Resume Next
        ImgStream.Flush() : ImgStream.Close() : ImgStream.Dispose() : ImgStream = Nothing
        ' The stream behind the Bitmap is left open because a GDI+ Bitmap can read from its source
        ' stream for as long as the Bitmap is alive.
        Dim bm As New System.Drawing.Bitmap(New MemoryStream(ImageDataArray))
        On Error Resume Next
        SaveImageToFile(bm, SaveToFile, JpegQuality, NoTip, ToGray, False, False, False)
        Return bm
    End Function

#End Region
#Region "合并pdfs"
    ''' <summary>
    ''' Starts a merge on a background thread and returns at once. All arguments are copied into
    ''' shared Thread* fields first, so a second call before ThreadHasExit turns True would
    ''' overwrite the inputs of the running merge. The ByRef parameters are not written back here;
    ''' callers read the outcome from MulDosResult once ThreadHasExit is True.
    ''' </summary>
    Public Function ThreadMergePdfs(ByVal InputPdfs As String,
                                    ByVal OutPutPdf As String,
                                    ByVal LicenseFile As String,
                                    ByRef HasMegerdFiles As Integer,
                                    Optional ByRef MergePdfDoc As Aspose.Pdf.Document = Nothing,
                                    Optional IsVLD As Boolean = False,
                                    Optional ByRef NoTip As Boolean = False,
                                    Optional ByRef FromFold As Boolean = False,
                                    Optional SavePath As String = "",
                                    Optional FromInputFolder As String = "",
                                    Optional IncludeSubFolders As Boolean = False,
                                    Optional EachSubFolderAsSingleOutPdf As Boolean = True,
                                    Optional ByRef HasMegeredFolds As Integer = 0) As String
        ' The flag is cleared before the thread starts, so a poller never sees a True left over
        ' from an earlier run.
        ThreadHasExit = False
        ThreadInputPdfs = InputPdfs : ThreadOutPutPdf = OutPutPdf : ThreadLincensFile = LicenseFile : ThreadVLD = IsVLD : ThreadNoTip = NoTip : ThreadSavepath = SavePath : ThreadHasMegerdFiles = HasMegerdFiles
        ThreadMergePdfDoc = MergePdfDoc : ThreadFromFold = FromFold : ThreadFromInputFolder = FromInputFolder : ThreadIncludeSubFolders = IncludeSubFolders : ThreadEachSubFolderAsSingleOutPdf = EachSubFolderAsSingleOutPdf : ThreadHasMegeredFolds = HasMegeredFolds
        Dim MergeThread As New Thread(Sub() ThreadMergeOrThreadMergePdf())
        MergeThread.Start()
    End Function
    ''' <summary>
    ''' Does the same page-by-page PDF merge as MergeOrThreadMergePdfs, with
    ''' HasConvertImageToPdfFiles as the file counter. For subfolders it hands off to
    ''' MergeOrThreadMergePdfs rather than calling itself.
    ''' </summary>
    Public Function MergeOrThreadMergeImagesToPdf(ByVal InputImagesToPdf As String,
                                            ByVal OutPutPdf As String,
                                            ByVal LicenseFile As String,
                                            ByRef HasConvertImageToPdfFiles As Integer,
                                            Optional ByRef MergePdfDoc As Aspose.Pdf.Document = Nothing,
                                            Optional IsVLD As Boolean = False,
                                            Optional ByRef NoTip As Boolean = False,
                                            Optional ByRef FromFold As Boolean = False,
                                            Optional SavePath As String = "",
                                            Optional FromInputFolder As String = "",
                                            Optional IncludeSubFolders As Boolean = False,
                                            Optional EachSubFolderAsSingleOutPdf As Boolean = True,
                                            Optional ByRef HasMegeredFolds As Integer = 0) As String
        '合并时：SavePath=输出文件夹。FromInputFolder=输入文件夹
        Dim AsposeLic As Aspose.Pdf.License
        ' A license and a new document are created only when the caller passes none, so a document
        ' passed in keeps collecting pages.
        If MergePdfDoc Is Nothing Then AsposeLic = New Aspose.Pdf.License() : AsposeLic.SetLicense(LicenseFile) : MergePdfDoc = New Aspose.Pdf.Document()
        Dim Disk As String = OutPutPdf.Substring(0, 1)
        Dim Dirs() As String, FromPath As String, SavePathFolder As String
        Dim PdfFiles() As String
Redo:   If FromFold Then
            If IncludeSubFolders Then
                If EachSubFolderAsSingleOutPdf Then
                    Dirs = Directory.GetDirectories(FromInputFolder)
                    For Each Folder As String In Dirs
                        FromPath = Folder.Replace(FromInputFolder, "")
                        MergePdfDoc.Dispose() : MergePdfDoc = Nothing
                        SavePathFolder = System.IO.Path.GetDirectoryName(SavePath & "\" & FromPath & ".pdf")
                        Directory.CreateDirectory(SavePathFolder)
                        SavePathFolder = SavePath & "\" & FromPath & ".pdf"
                        ' Each subfolder goes to MergeOrThreadMergePdfs with the same flags and
                        ' the shared ByRef counters, so nested folders are handled the same way
                        ' and the counts cover the whole tree.
                        MergeOrThreadMergePdfs("", SavePathFolder, LicenseFile, HasConvertImageToPdfFiles, MergePdfDoc, IsVLD, NoTip, FromFold, SavePath, Folder, IncludeSubFolders, EachSubFolderAsSingleOutPdf, HasMegeredFolds)
                        HasMegeredFolds += 1
                    Next
                    PdfFiles = Directory.GetFiles(FromInputFolder, "pdf", SearchOption.TopDirectoryOnly) : HasMegeredFolds += 1
                Else
                    PdfFiles = Directory.GetFiles(FromInputFolder, "pdf", SearchOption.AllDirectories) : HasMegeredFolds += 1
                End If
            Else
                PdfFiles = Directory.GetFiles(FromInputFolder, "pdf", SearchOption.TopDirectoryOnly) : HasMegeredFolds += 1
            End If
        Else
            PdfFiles = InputImagesToPdf.Split(vbCrLf)
        End If
        Dim HasFiles As Integer = PdfFiles.GetUpperBound(0)
        ' The loop stops one short of the upper bound. For two paths each followed by vbCrLf, the
        ' split gives three entries and only indices 0 and 1 are opened.
        For i As Integer = 0 To HasFiles - 1
            Dim doc As New Aspose.Pdf.Document(PdfFiles(i))
            HasConvertImageToPdfFiles += 1
            ' The counter rises before the check and is shared across the run, so when IsVLD is
            ' False the fourth file ends the loop before its pages are added.
            If HasConvertImageToPdfFiles > 3 And Not IsVLD Then Exit For
            MergePdfDoc.Pages.Add(doc.Pages) : ProgInfos = (i + 1) & "/" & HasFiles & "；已合并文件数：" & HasConvertImageToPdfFiles & "；已合并文件夹数：" & HasMegeredFolds
        Next
REdos:
        ' Same disk-full loop as the other saves: True from ShowDiskFullReport skips the save,
        ' otherwise it is attempted again.
        On Error Resume Next : MergePdfDoc.Save(OutPutPdf, Aspose.Pdf.SaveFormat.Pdf)
        If Err.Number = 61 And Not NoTip Then
            If ShowDiskFullReport(Disk, NoTip) Then
                GoTo SaveDone
            Else
            End If
            GoTo REdos
        End If
SaveDone:
        MergePdfDoc.Dispose() : MergePdfDoc = Nothing
        ' Returns the two counters as "files:folders", e.g. "3:2".
        Return HasConvertImageToPdfFiles & ":" & HasMegeredFolds
    End Function
    ''' <summary>
    ''' Merges PDFs into MergePdfDoc, then saves and disposes it. Inputs are either a list of paths
    ''' separated by line breaks or a folder scan, and each subfolder can become its own output in a
    ''' mirrored folder tree under SavePath.
    ''' </summary>
    Public Function MergeOrThreadMergePdfs(ByVal InputPdfs As String,
                                            ByVal OutPutPdf As String,
                                            ByVal LicenseFile As String,
                                            ByRef HasMegerdFiles As Integer,
                                            Optional ByRef MergePdfDoc As Aspose.Pdf.Document = Nothing,
                                            Optional IsVLD As Boolean = False,
                                            Optional ByRef NoTip As Boolean = False,
                                            Optional ByRef FromFold As Boolean = False,
                                            Optional SavePath As String = "",
                                            Optional FromInputFolder As String = "",
                                            Optional IncludeSubFolders As Boolean = False,
                                            Optional EachSubFolderAsSingleOutPdf As Boolean = True,
                                            Optional ByRef HasMegeredFolds As Integer = 0) As String
        '合并时：SavePath=输出文件夹。FromInputFolder=输入文件夹
        Dim AsposeLic As Aspose.Pdf.License
        If MergePdfDoc Is Nothing Then AsposeLic = New Aspose.Pdf.License() : AsposeLic.SetLicense(LicenseFile) : MergePdfDoc = New Aspose.Pdf.Document()
        ' Only the drive letter of the output path is kept, for the disk-full prompt.
        Dim Disk As String = OutPutPdf.Substring(0, 1)
        Dim Dirs() As String, FromPath As String, SavePathFolder As String
        Dim PdfFiles() As String
Redo:   If FromFold Then
            If IncludeSubFolders Then
                If EachSubFolderAsSingleOutPdf Then
                    Dirs = Directory.GetDirectories(FromInputFolder)
                    ' FromPath is the subfolder path with the input root removed: with
                    ' FromInputFolder "D:\in" and Folder "D:\in\a", FromPath is "\a" and the
                    ' output becomes SavePath & "\\a.pdf". Its directory is created first so the
                    ' save has a place to go.
                    For Each Folder As String In Dirs
                        FromPath = Folder.Replace(FromInputFolder, "")
                        ' The current document is dropped so the recursive call creates a fresh
                        ' one for this subfolder.
                        MergePdfDoc.Dispose() : MergePdfDoc = Nothing
                        SavePathFolder = System.IO.Path.GetDirectoryName(SavePath & "\" & FromPath & ".pdf")
                        Directory.CreateDirectory(SavePathFolder)
                        SavePathFolder = SavePath & "\" & FromPath & ".pdf"
                        ' The recursive call disposes its document and sets MergePdfDoc back to
                        ' Nothing through ByRef, so each sibling folder starts with its own
                        ' document.
                        MergeOrThreadMergePdfs("", SavePathFolder, LicenseFile, HasMegerdFiles, MergePdfDoc, IsVLD, NoTip, FromFold, SavePath, Folder, IncludeSubFolders, EachSubFolderAsSingleOutPdf, HasMegeredFolds)
                        ' Counted after the subfolder's own work, which has already added its own
                        ' folder counts to the same counter.
                        HasMegeredFolds += 1
                    Next
                    ' Scans the folder's own top-level files once its subfolders are done,
                    ' counting the folder itself once more.
                    PdfFiles = Directory.GetFiles(FromInputFolder, "pdf", SearchOption.TopDirectoryOnly) : HasMegeredFolds += 1
                Else
                    ' Without one output per subfolder, the whole tree is scanned and merged into
                    ' a single output.
                    PdfFiles = Directory.GetFiles(FromInputFolder, "pdf", SearchOption.AllDirectories) : HasMegeredFolds += 1
                End If
            Else
                PdfFiles = Directory.GetFiles(FromInputFolder, "pdf", SearchOption.TopDirectoryOnly) : HasMegeredFolds += 1
            End If
        Else
            PdfFiles = InputPdfs.Split(vbCrLf)
        End If
        ' As in the image variant, the loop's last index is HasFiles - 1, so the entry at the
        ' upper bound is never opened.
        Dim HasFiles As Integer = PdfFiles.GetUpperBound(0)
        For i As Integer = 0 To HasFiles - 1
            Dim doc As New Aspose.Pdf.Document(PdfFiles(i))
            HasMegerdFiles += 1
            ' When IsVLD is False, at most three files are merged across the whole run, subfolders
            ' included, because the counter is shared by reference.
            If HasMegerdFiles > 3 And Not IsVLD Then Exit For
            ' Appends all pages of the opened file. The progress text uses HasFiles, the upper
            ' bound, as its denominator.
            MergePdfDoc.Pages.Add(doc.Pages) : ProgInfos = (i + 1) & "/" & HasFiles & "；已合并文件数：" & HasMegerdFiles & "；已合并文件夹数：" & HasMegeredFolds
        Next
REdos:
        ' On error 61 the save is retried until ShowDiskFullReport returns True.
        On Error Resume Next : MergePdfDoc.Save(OutPutPdf, Aspose.Pdf.SaveFormat.Pdf)
        If Err.Number = 61 And Not NoTip Then
            If ShowDiskFullReport(Disk, NoTip) Then
                GoTo SaveDone
            Else
            End If
            GoTo REdos
        End If
SaveDone:
        ' Setting the ByRef document to Nothing tells the caller, including a recursive parent,
        ' that this document is finished.
        MergePdfDoc.Dispose() : MergePdfDoc = Nothing
        Return HasMegerdFiles & ":" & HasMegeredFolds
    End Function
#End Region
End Class
