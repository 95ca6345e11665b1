' Merges image and PDF files into PDF documents with Aspose.Pdf, working either from a folder scan
' or from a newline-separated list of paths. Each PDF source has all its pages appended to the
' target document. Each image becomes one page the size of the image, with the image drawn at the
' origin. In the per-subfolder modes, files are taken in list order, and a new output document
' starts whenever the parent directory changes, so files from one folder must be adjacent in the
' list. Every save goes through a retry loop that re-saves while VB error 61 (disk full) persists,
' until ShowDiskFullReport returns True or NoTip is set. Progress text goes to ProgInfos, and
' Application.DoEvents keeps the form responsive during long runs.
Option Explicit On
Imports System.IO
Imports System.Windows.Forms

Partial Public Class EvsaRexToolKits
    ''' <summary>
    ''' 将混合图片与pdf即指定文件夹，按规则转换合并为一个pdf,含指定文件夹内子文件夹，每个子文件夹含相同多张图片或pdf合同和发票图片或其他，可设置按不同顺序合并
    ''' </summary>
    ''' <param name="InputImagesPdfsOneFold">待转换一个文件夹路径，含子文件夹，每个相同多张图片或pdf合同和发票图片或其他</param>
    ''' <param name="OutPdfFileOrPath">转后保存的一个pdf目标文件夹</param>
    ''' <param name="PdfLicense">Aspose.Pdf许可文件路径</param>
    ''' <param name="GivenSavePdfFilenameOnly">转后合共保存的一个pdf文件名(不含扩展名)，例如"完整合同影印件"</param>
    ''' <param name="InCludeSubFold">是否将含子文件夹中文件一起参与转换，默认不含=False</param>
    ''' <param name="EachSubFoldAsOnePdf">是否每子文件夹组成一个pdf,默认false保存到指定的同一pdf文件GivenSavePdfFilenameOnly；=true则每个子文件夹保存为OutPdfFileOrPath\子文件夹名.pdf</param>
    ''' <param name="EachSubFoldSaveInsitu">EachSubFoldAsOnePdf=true有效，默认false保存到OutPdfFileOrPath,=true则保存在子文件夹同级位置，以子文件夹名.pdf命名</param>
    ''' <param name="FileOrderRule">文件排序规则，=0按文件名顺序；非0时(EachSubFoldAsOnePdf=true有效)每个文件夹内按合同图片.jpg/jpeg、发票图片.jpg/jpeg、其他文件顺序合并</param>
    ''' <param name="FileOrderRule1">排序规则1说明，仅作说明不参与处理</param>
    ''' <param name="FileOrderRule2">排序规则2说明，仅作说明不参与处理</param>
    ''' <param name="FileOrderRule3">排序规则3说明，仅作说明不参与处理</param>
    ''' <param name="IsVLD">试用版仅转前6个文件；传true转全部文件，默认false</param>
    ''' <param name="NoTip">默认false弹窗提示消息,传入ref变量=true则略过提示，例如硬盘空间不够提示</param>
    ''' <param name="DelAfter">默认false不删除源图片或pdf文件，true则删除，注意备份</param>
    ''' <param name="OverWrite">true则覆盖已有的同名(含路径)输出文件，默认true；false则按分隔符+递增数字取文件名，例如1.pdf存在则保存为1(1).pdf</param>
    ''' <param name="Separator">OverWrite=false时有效，递增数字的分隔符，默认"()"</param>
    ''' <param name="FileType">可转文件类型，默认"*.jpg|*.jpeg|*.bmp|*.png|*.gif|*.tif|*.tiff|*.pdf"，不含"|"的单一类型时按该类型筛选文件</param>
    ''' <returns>EachSubFoldAsOnePdf=true返回生成的pdf文件数，否则返回源文件数</returns>
    Public Function ConvertOneFoldWithImagesAndPdfsToOnePdf(ByVal InputImagesPdfsOneFold As String, ByVal OutPdfFileOrPath As String, ByVal PdfLicense As String, Optional GivenSavePdfFilenameOnly As String = "", Optional ByVal InCludeSubFold As Boolean = False, Optional ByVal EachSubFoldAsOnePdf As Boolean = False, Optional ByVal EachSubFoldSaveInsitu As Boolean = False, Optional FileOrderRule As String = "0-按文件夹文件名递增排序", Optional FileOrderRule1 As String = "1-系列合同_01/02/03/04...jpg/jpeg+发票.jpg/jpeg+其他.jpg", Optional FileOrderRule2 As String = "2-合同.pdf+发票.jpg/jpeg+其他.jpg/jpeg", Optional FileOrderRule3 As String = "3-合同.pdf+发票.jpg/jpeg+其他.jpg/jpeg；合同要保留电子章", Optional ByRef IsVLD As Boolean = False, Optional ByRef NoTip As Boolean = False, Optional ByVal DelAfter As Boolean = False, Optional ByVal OverWrite As Boolean = True, Optional Separator As String = "()", Optional FileType As String = "*.jpg|*.jpeg|*.bmp|*.png|*.gif|*.tif|*.tiff|*.pdf") As Integer
        ' The license file path is passed straight to SetLicense before any Aspose document is
        ' created in this call.
        Dim Lic As New Aspose.Pdf.License
        Lic.SetLicense(PdfLicense)
        Dim Files() As String
        ' "*.*" is the default search pattern, so when FileType lists several types separated by
        ' "|", every file found is kept and no extension check follows.
        Dim Filter As String = "*.*"
        Dim IsSingleFileterSuffix As Boolean
        ' Only a single type without "|" becomes the search pattern. For example, FileType "*.pdf"
        ' sets Filter to "*.pdf" and turns on the extension re-check below.
        If FileType <> "" And FileType.Contains("|") = False Then
            Filter = FileType
            IsSingleFileterSuffix = True
        End If
        ' AllDirectories also returns files from nested subfolders, and the per-subfolder grouping
        ' later relies on their parent directories.
        If InCludeSubFold = True Then
            Files = Directory.GetFiles(InputImagesPdfsOneFold, Filter, SearchOption.AllDirectories)
        Else
            Files = Directory.GetFiles(InputImagesPdfsOneFold, Filter, SearchOption.TopDirectoryOnly)
        End If
        ' Val keeps only the leading number of the rule text, so "1-系列合同..." gives 1 and the
        ' default "0-按文件夹..." gives 0. The result is stored back as a string and compared
        ' numerically below.
        FileOrderRule = Val(FileOrderRule)
        ' Num is the upper bound, which is -1 when the folder yields no files.
        Dim Num As Integer = Files.GetUpperBound(0)
        Dim Files1() As String = Nothing
        Dim FileAddCount As Integer
        Dim i As Integer
        ' In .NET, a search pattern with a three-letter extension also matches longer extensions
        ' that start with it (for example, "*.jpg" also matches ".jpgx"), so each hit is checked
        ' again against FileType.
        If IsSingleFileterSuffix = True Then
            For i = 0 To Num
                Filter = IO.Path.GetExtension(Files(i)).ToLower
                ' This is a substring test of the lower-cased extension against FileType. With
                ' FileType "*.pdf", a file ending ".pdf" passes and one ending ".pdfx" does not.
                If FileType.Contains(Filter) Then
                    ReDim Preserve Files1(FileAddCount)
                    Files1(FileAddCount) = Files(i)
                    FileAddCount = FileAddCount + 1
                End If
                ' Shows progress as "current/total" and yields to the UI message loop between
                ' files.
                ProgInfos = "图像Pdf文件筛选中..." & i + 1 & "/" & Num + 1
                Application.DoEvents()
            Next
            Files = Nothing
            ' Files is rebuilt with exactly the matched entries. With zero matches, ReDim
            ' Files(-1) leaves an empty array and Files1 stays Nothing, so no copy is made.
            ReDim Files(FileAddCount - 1)
            If Files1 IsNot Nothing Then Files1.CopyTo(Files, 0)
            Files1 = Nothing
            Files1 = Nothing
        End If
        ' Leaves before any document is created when the scan found nothing.
        If Num < 0 Then
            Return 0
        End If
        Dim rtn As Integer, PdfDoc As Aspose.Pdf.Document, FoldInPdfs As String, OldFold As String, Fold As String, n As Integer
        Dim SaveFile As String, PageCount As Integer, CompletePath As String, TempFile As String, m As Integer
        Dim ContractFiles As String, InvoiceFiles As String, OtherFiles As String, SortedFiles As String, SortFold As String
        ' In per-subfolder mode, one document is built per parent directory and written out when
        ' the next file's directory differs.
        If EachSubFoldAsOnePdf = True Then
            PdfDoc = Nothing
            OldFold = ""
            SaveFile = ""
            ' A non-zero rule reorders each folder's files as contract images, then invoice
            ' images, then everything else, keeping the scan order inside each group.
            If FileOrderRule <> 0 Then
                ReDim Files1(Num)
                For i = 0 To Num
                    ProgInfos = "图片Pdf混合转Pdf排序中..." & i + 1 & "/" & Num + 1
                    CompletePath = IO.Path.GetDirectoryName(Files(i))
                    Filter = IO.Path.GetExtension(Files(i)).ToLower
                    TempFile = IO.Path.GetFileNameWithoutExtension(Files(i))
                    ' SortFold starts as Nothing, which equals "" in a VB string comparison, so
                    ' the first file is treated as the same folder. Buffers are flushed only when
                    ' the directory changes.
                    If SortFold = "" Or SortFold = CompletePath Then
                        ' Only .jpg/.jpeg names containing "合同" or "contract" (case-insensitive)
                        ' are treated as contract pages. A PDF contract falls into the "other"
                        ' group.
                        If InStr(".jpeg .jpg", Filter) > 0 And (TempFile.Contains("合同") Or TempFile.ToLower.Contains("contract")) Then
                            ContractFiles = ContractFiles & Files(i) & vbTab
                        Else
                            ' The invoice match works the same way, with "发票" or "innovice" in the
                            ' file name.
                            If InStr(".jpeg .jpg", Filter) > 0 And (TempFile.Contains("发票") Or TempFile.ToLower.Contains("innovice")) Then
                                InvoiceFiles = InvoiceFiles & Files(i) & vbTab
                            Else
                                OtherFiles = OtherFiles & Files(i) & vbTab
                            End If
                        End If
                    Else
                        '不相同，前面记录已赋值给前面语句赋值，可在此清空重新赋值
                        SortedFiles = SortedFiles & ContractFiles & InvoiceFiles & OtherFiles
                        ' The previous folder's three groups were just appended to SortedFiles, so
                        ' the buffers restart empty and the current file is classified as the
                        ' first of the new folder.
                        SortFold = ""
                        ContractFiles = ""
                        InvoiceFiles = ""
                        OtherFiles = ""
                        If InStr(".jpeg .jpg", Filter) > 0 And (TempFile.Contains("合同") Or TempFile.ToLower.Contains("contract")) Then
                            ContractFiles = ContractFiles & Files(i) & vbTab
                        Else
                            If InStr(".jpeg .jpg", Filter) > 0 And (TempFile.Contains("发票") Or TempFile.ToLower.Contains("innovice")) Then
                                InvoiceFiles = InvoiceFiles & Files(i) & vbTab
                            Else
                                OtherFiles = OtherFiles & Files(i) & vbTab
                            End If
                        End If
                    End If
                    ' The directory is recorded after every file, so the next iteration compares
                    ' against the immediately preceding file.
                    SortFold = CompletePath
                Next
                ' Flushes the last folder's groups, which the loop never reaches through its Else
                ' branch.
                SortedFiles = SortedFiles & ContractFiles & InvoiceFiles & OtherFiles
                Files = Nothing
                ' Every entry ends with a tab, so the split array also has an empty final element
                ' after the real paths.
                Files = Split(SortedFiles, vbTab)
            End If
            ' Files holds either the scan order or the sorted order, depending on FileOrderRule.
            For m = 0 To Num
                Dim TestFilename As String = Files(m)
                If FileOrderRule <> 0 Then
                    ' Removes any tab left over from the tab-joined list before the path is used.
                    TestFilename = Replace(TestFilename, vbTab, "")
                End If
                FoldInPdfs = IO.Path.GetDirectoryName(TestFilename)
                ' A directory change closes the current document. The OldFold <> "" check keeps
                ' the first file from triggering a save of a document that does not exist yet.
                If OldFold <> FoldInPdfs And OldFold <> "" Then
                    ' When OverWrite is False, GetSameNewname supplies a non-colliding name using
                    ' Separator, for example "A.pdf" becoming "A(1).pdf".
                    If OverWrite = False Then SaveFile = GetSameNewname(SaveFile, Separator)
                    Do
                        ' The save repeats only while error 61 (disk full) recurs. Any other error
                        ' ends the loop on the next test.
                        On Error Resume Next
                        PdfDoc.Save(SaveFile)
                        If Err.Number = 61 And NoTip = False Then
                            ' Only the first character of the save path, the drive letter, is
                            ' passed to ShowDiskFullReport. A True result stops further retries
                            ' and suppresses later prompts through NoTip.
                            If ShowDiskFullReport(SaveFile.Substring(0, 1), NoTip) Then
                                NoTip = True
                                Exit Do
                            End If
                        End If
                    Loop While Err.Number = 61 And NoTip = False
                    ' The document is disposed of once saved, and rtn counts the PDFs written.
                    PdfDoc.Dispose()
                    PdfDoc = Nothing
                    rtn = rtn + 1
                End If
                ' Starts a new document for the current file's directory and decides its output
                ' name.
                If PdfDoc Is Nothing Then
                    PdfDoc = New Aspose.Pdf.Document
                    OldFold = ""
                    PageCount = 1
                    ' For example, with file C:\in\A\x.jpg, OldFold is C:\in\A and Fold is "A".
                    ' The in-situ output is C:\in\A.pdf; otherwise it is OutPdfFileOrPath\A.pdf.
                    OldFold = IO.Path.GetDirectoryName(TestFilename)
                    n = InStrRev(OldFold, "\")
                    Fold = Mid(OldFold, n + 1)
                    If EachSubFoldSaveInsitu = True Then
                        SaveFile = OldFold & ".pdf"
                    Else
                        SaveFile = OutPdfFileOrPath & "\" & Fold & ".pdf"
                    End If
                    If OverWrite = False Then SaveFile = GetSameNewname(SaveFile, Separator)
                End If
                Filter = IO.Path.GetExtension(TestFilename).ToLower
                ' A PDF source contributes all of its pages in order. It is disposed of after its
                ' pages are added to the target.
                If Filter = ".pdf" Then
                    Dim PdfDoc1 As New Aspose.Pdf.Document(TestFilename)
                    PdfDoc.Pages.Add(PdfDoc1.Pages)
                    PdfDoc1.Dispose()
                    PdfDoc1 = Nothing
                Else
                    Dim IStamp As Aspose.Pdf.ImageStamp
                    ' Once executed, On Error Resume Next stays in force for the rest of the
                    ' function, so later failing statements also continue with the next line.
                    On Error Resume Next
                    IStamp = New Aspose.Pdf.ImageStamp(TestFilename)
                    ' If the image cannot be loaded, the pages built so far are saved to SaveFile
                    ' and the load is tried once more.
                    If Err.Number <> 0 Then
                        On Error Resume Next
                        PdfDoc.Save(SaveFile)
                        IStamp = New Aspose.Pdf.ImageStamp(TestFilename)
                    End If
                    ' The page takes the image's own size. A stamp 800 wide and 600 high gives an
                    ' 800×600 page, and the stamp placed at 0,0 covers it exactly.
                    Dim ImageW As Integer = CInt(IStamp.Width)
                    Dim ImageH As Integer = CInt(IStamp.Height)
                    PdfDoc.Pages.Add()
                    PdfDoc.Pages(PdfDoc.Pages.Count).SetPageSize(ImageW, ImageH)
                    IStamp.XIndent = 0
                    IStamp.YIndent = 0
                    ' With Background False, the stamp is drawn in front of the page content
                    ' rather than behind it.
                    IStamp.Background = False
                    PdfDoc.Pages(PdfDoc.Pages.Count).AddStamp(IStamp)
                    ProgInfos = "图片Pdf混合转Pdf中..." & m + 1 & "/" & Num + 1
                    IStamp = Nothing
                End If
                ' Source files are deleted as soon as they have been added, before the output is
                ' saved.
                If DelAfter Then
                    On Error Resume Next
                    Kill(TestFilename)
                End If
                ' Without IsVLD, the loop stops after index 5, so at most six source files are
                ' processed in total, across all folders.
                If IsVLD = False Then
                    If m >= 5 Then
                        Exit For
                    End If
                End If
                Application.DoEvents()
                PageCount = PageCount + 1
            Next
            ' Saves the last open document, which no directory change closed, using the same
            ' disk-full retry.
            If PdfDoc Is Nothing = False Then
                Do
                    On Error Resume Next
                    PdfDoc.Save(SaveFile)
                    If Err.Number = 61 And NoTip = False Then
                        If ShowDiskFullReport(SaveFile.Substring(0, 1), NoTip) Then
                            NoTip = True
                            Exit Do
                        End If
                    End If
                Loop While Err.Number = 61 And NoTip = False
                PdfDoc.Dispose()
                PdfDoc = Nothing
                rtn = rtn + 1
            End If
            ' Setting Num to rtn - 1 makes the final Return yield the number of PDFs written. For
            ' example, three folders give rtn = 3, Num = 2, and a return of 3.
            Num = rtn - 1
        Else
            ' In single-output mode, all files go into one document named after
            ' GivenSavePdfFilenameOnly.
            Dim PdfDoc1 As Aspose.Pdf.Document = New Aspose.Pdf.Document
            ' For example, with output folder D:\out and name "完整合同影印件", the target is
            ' D:\out\完整合同影印件.pdf.
            Dim SaveOnePdfFile As String = OutPdfFileOrPath & "\" & GivenSavePdfFilenameOnly & ".pdf"
            If OverWrite = False Then SaveOnePdfFile = GetSameNewname(SaveOnePdfFile, Separator)
            For m = 0 To Num
                Dim TestFilename As String = Files(m)
                Dim FileExt As String = IO.Path.GetExtension(TestFilename).ToLower
                If FileExt = ".pdf" Then
                    Dim PdfDoc2 As New Aspose.Pdf.Document(TestFilename)
                    PdfDoc1.Pages.Add(PdfDoc2.Pages)
                    PdfDoc2.Dispose()
                    PdfDoc2 = Nothing
                Else
                    Dim IStamp As Aspose.Pdf.ImageStamp
                    On Error Resume Next
                    IStamp = New Aspose.Pdf.ImageStamp(TestFilename)
                    ' The same save-then-reload-once handling as the per-folder branch applies
                    ' when an image fails to load.
                    If Err.Number <> 0 Then
                        On Error Resume Next
                        PdfDoc1.Save(SaveOnePdfFile)
                        IStamp = New Aspose.Pdf.ImageStamp(TestFilename)
                    End If
                    Dim ImageW As Integer = CInt(IStamp.Width)
                    Dim ImageH As Integer = CInt(IStamp.Height)
                    PdfDoc1.Pages.Add()
                    PdfDoc1.Pages(PdfDoc1.Pages.Count).SetPageSize(ImageW, ImageH)
                    IStamp.XIndent = 0
                    IStamp.YIndent = 0
                    IStamp.Background = False
                    PdfDoc1.Pages(PdfDoc1.Pages.Count).AddStamp(IStamp)
                    ProgInfos = "图片Pdf混合转Pdf中..." & m + 1 & "/" & Num + 1
                    IStamp = Nothing
                End If
                If DelAfter Then
                    On Error Resume Next
                    Kill(TestFilename)
                End If
                ' The trial limit applies here as well: the sixth file is the last one added.
                If IsVLD = False Then
                    If m >= 5 Then Exit For
                End If
                Application.DoEvents()
            Next
            ' The single document is written once, after the loop, with the disk-full retry.
            Do
                On Error Resume Next
                PdfDoc1.Save(SaveOnePdfFile)
                If Err.Number = 61 And NoTip = False Then
                    ' Here the drive letter comes from the output folder rather than from the file
                    ' name.
                    If ShowDiskFullReport(OutPdfFileOrPath.Substring(0, 1), NoTip) Then
                        NoTip = True
                        Exit Do
                    End If
                End If
            Loop While Err.Number = 61 And NoTip = False
            PdfDoc1.Dispose()
            PdfDoc1 = Nothing
        End If
        ' In per-folder mode this is the PDF count. Otherwise it is the number of files listed,
        ' even when the trial limit stopped early.
        Return Num + 1
    End Function
    ''' <summary>
    ''' 将多个图片与pdf文件按顺序合并为一个pdf
    ''' </summary>
    ''' <param name="ImagesAndPdfsFiles">待合并文件完整路径，多个以回车换行分隔</param>
    ''' <param name="PdfLicenseFile">Aspose.Pdf许可文件路径</param>
    ''' <param name="SaveOnePdfFile">合并后保存的pdf文件</param>
    ''' <param name="NoTip">默认false弹窗提示消息,传入ref变量=true则略过提示，例如硬盘空间不够提示</param>
    ''' <param name="IsVLD">试用版仅转前6个文件；传true转全部文件，默认false</param>
    ''' <param name="OverWrite">true则覆盖已有的同名输出文件，默认true；false则按分隔符+递增数字取文件名</param>
    ''' <param name="Separator">OverWrite=false时有效，递增数字的分隔符，默认"()"</param>
    ''' <param name="DelAfter">默认false不删除源图片或pdf文件，true则删除，注意备份</param>
    Public Function ConvertImagesAndPdfsToOnePdf(ByVal ImagesAndPdfsFiles As String, ByVal PdfLicenseFile As String, ByVal SaveOnePdfFile As String, Optional ByRef NoTip As Boolean = False, Optional ByVal IsVLD As Boolean = False, Optional ByVal OverWrite As Boolean = True, Optional Separator As String = "()", Optional ByVal DelAfter As Boolean = False) As Integer
        ' The list is processed in the given order into one document that is saved to
        ' SaveOnePdfFile.
        Dim Lic As New Aspose.Pdf.License
        Lic.SetLicense(PdfLicenseFile)
        Dim PdfDoc As New Aspose.Pdf.Document
        ' Splitting on carriage return alone leaves a leading line feed on every entry after the
        ' first, which is removed below.
        Dim Files() As String = ImagesAndPdfsFiles.Split(CChar(vbCr))
        Dim Num As Integer = Files.GetUpperBound(0)
        If Num < 0 Then
            Return 0
        End If
        If OverWrite = False Then SaveOnePdfFile = GetSameNewname(SaveOnePdfFile, Separator)
        Dim Filter As String, TestFilename As String
        Dim PageIndex As Integer
        For i As Integer = 0 To Num
            ProgInfos = "图片/Pdf混合转pdf中..." & i + 1 & "/" & Num + 1
            ' For example, "a.pdf" & vbCrLf & "b.jpg" splits into "a.pdf" and vbLf & "b.jpg", and
            ' the replacements turn the second entry into "b.jpg".
            TestFilename = Replace(Files(i), vbCrLf, "")
            TestFilename = Replace(TestFilename, vbLf, "")
            Filter = IO.Path.GetExtension(TestFilename).ToLower
            If Filter = ".pdf" Then
                Dim PdfDoc1 As New Aspose.Pdf.Document(TestFilename)
                PdfDoc.Pages.Add(PdfDoc1.Pages)
                PdfDoc1.Dispose()
                PdfDoc1 = Nothing
                If DelAfter Then
                    On Error Resume Next
                    Kill(TestFilename)
                End If
            Else
                ' Only these image extensions are converted. Any other extension is skipped
                ' without a page, but it still counts toward the six-file trial limit.
                If InStr(".jpg .jpeg .bmp .png .gif .tif .tiff", Filter) <> 0 Then
                    ' The page is added before the image loads, and its index is kept so the size
                    ' and stamp go onto that exact page.
                    PdfDoc.Pages.Add()
                    PageIndex = PdfDoc.Pages.Count
                    Dim IStamp As Aspose.Pdf.ImageStamp
                    On Error Resume Next
                    IStamp = New Aspose.Pdf.ImageStamp(TestFilename)
                    ' On a failed load, the pages so far are saved and the image is read once
                    ' more.
                    If Err.Number <> 0 Then
                        On Error Resume Next
                        PdfDoc.Save(SaveOnePdfFile)
                        IStamp = New Aspose.Pdf.ImageStamp(TestFilename)
                    End If
                    Dim ImageW As Integer = CInt(IStamp.Width)
                    Dim ImageH As Integer = CInt(IStamp.Height)
                    PdfDoc.Pages(PageIndex).SetPageSize(ImageW, ImageH)
                    IStamp.XIndent = 0
                    IStamp.YIndent = 0
                    IStamp.Background = False
                    PdfDoc.Pages(PageIndex).AddStamp(IStamp)
                    IStamp = Nothing
                    ' An image source is deleted only when its extension was accepted above.
                    If DelAfter Then
                        On Error Resume Next
                        Kill(TestFilename)
                    End If
                End If
            End If
            ' Without IsVLD, processing ends after the sixth entry (index 5).
            If IsVLD = False And i >= 5 Then
                Exit For
            End If
        Next
        ' DoEvents runs between retries. This loop does not set NoTip itself, so it ends when
        ' ShowDiskFullReport returns True or the error clears.
        Do
            On Error Resume Next
            PdfDoc.Save(SaveOnePdfFile)
            If Err.Number = 61 And NoTip = False Then
                If ShowDiskFullReport(SaveOnePdfFile.Substring(0, 1), NoTip) Then
                    Exit Do
                End If
            End If
            Application.DoEvents()
        Loop While Err.Number = 61 And NoTip = False
        PdfDoc.Dispose()
        PdfDoc = Nothing
    End Function
    ''' <summary>
    ''' 将混合图片与pdf,可以每子文件夹组成一个pdf放到一指定文件夹，可设置按不同顺序
    ''' </summary>
    ''' <param name="InputPdfsFold">待合并pdf文件所在文件夹路径</param>
    ''' <param name="NameRule">每子文件夹组成一个pdf时的文件名规则，1-以其子文件夹命名；2-以其子文件夹内第一个文件名命名，文件名中有_、-、(、（、#、空格就截到第一次出现处前面+.pdf；3-以指定基准名+递增系列号命名，可自动实现"交易影像证据_1.pdf、交易影像证据_2.pdf"</param>
    ''' <param name="IsVLD">试用版仅转前6个文件；传true转全部文件，默认false</param>
    ''' <param name="NoTip">默认不传入无值时=false,传入ref变量=true则自动略过或禁止弹窗消息框提示，=false弹窗提示消息</param>
    ''' <param name="BaseName">给定基准名，NameRule=3-以指定基准名+递增系列号命名时有效</param>
    ''' <param name="BaseNameIndex">默认=1,NameRule=3时有效，系列pdf的起始序列号，调用后为下一个序列号</param>
    ''' <param name="DelAfter">默认false不删除源pdf文件，true则删除，注意备份</param>
    ''' <param name="OverWrite">true则覆盖已有的同名(含路径)输出文件，默认true；false则按分隔符+递增数字取文件名，例如1.pdf存在则保存为1(1).pdf</param>
    ''' <param name="Separator">OverWrite=false时有效，递增数字的分隔符，默认"()"</param>
    ''' <returns>返回pdf合并文件夹内总转换的pdf文件数</returns>
    Public Function ConvertPdfFoldsToPdfs(ByVal InputPdfsFold As String, ByVal OutPdfFileOrPath As String, ByVal PdfLicense As String, Optional GivenSavePdfFilenameOnly As String = "", Optional ByVal InCludeSubFold As Boolean = False, Optional ByVal EachSubFoldAsOnePdf As Boolean = False, Optional ByVal EachSubFoldSaveInsitu As Boolean = False, Optional NameRule As String = "0-指定的输出文件名；1-以其子文件夹命名，2-以其子文件夹内第一个文件名命名；3-以指定基准名+递增系列号命名", Optional ByRef IsVLD As Boolean = False, Optional ByRef NoTip As Boolean = False, Optional ByVal BaseName As String = "", Optional ByRef BaseNameIndex As Integer = 1, Optional ByVal DelAfter As Boolean = False, Optional ByVal OverWrite As Boolean = True, Optional Separator As String = "()") As Integer
        ' Only .pdf files are collected. They are merged either per parent directory, using
        ' NameRule for the output names, or into one file.
        Dim Lic As New Aspose.Pdf.License
        Lic.SetLicense(PdfLicense)
        Dim Files() As String
        If InCludeSubFold = True Then
            Files = Directory.GetFiles(InputPdfsFold, "*.pdf", SearchOption.AllDirectories)
        Else
            Files = Directory.GetFiles(InputPdfsFold, "*.pdf", SearchOption.TopDirectoryOnly)
        End If
        ' Val keeps the leading number of the rule text, so the default text gives 0.
        NameRule = Val(NameRule)
        Dim Num As Integer = Files.GetUpperBound(0)
        If Num < 0 Then
            Return 0
        End If
        Dim CompletePath As String, Dir As String, FoldIndex As Integer, FoldInPdfs As String
        Dim i As Integer, OldFold As String, Fold As String, n As Integer, rtn As Integer, PdfDoc As Aspose.Pdf.Document, FoldHeader As String, SaveFile As String, PageCount As Integer, CompletePath1 As String
        If EachSubFoldAsOnePdf = True Then
            ' CompletePath is the parent directory of OutPdfFileOrPath, and the in-situ names
            ' below are placed there. For example, D:\out\res gives D:\out.
            CompletePath = IO.Path.GetDirectoryName(OutPdfFileOrPath)
            Dir = IO.Path.GetFileNameWithoutExtension(OutPdfFileOrPath)
            FoldIndex = InStrRev(InputPdfsFold, "\")
            FoldInPdfs = Mid(InputPdfsFold, FoldIndex + 1)
            Lic.SetLicense(PdfLicense)
            NameRule = Val(NameRule)
            PdfDoc = Nothing
            OldFold = ""
            SaveFile = ""
            ' As in the image variant, a new output starts whenever the parent directory differs
            ' from the previous file's.
            For i = 0 To Num
                Dim FoldFiles As String = Files(i)
                CompletePath1 = IO.Path.GetDirectoryName(FoldFiles)
                '若取得完全路径与前面一个文件取得路径相同，表示是同一文件夹，
                If OldFold <> CompletePath1 And OldFold <> "" Then
                    If OverWrite = False Then SaveFile = GetSameNewname(SaveFile, Separator)
                    Do
                        On Error Resume Next
                        PdfDoc.Save(SaveFile)
                        If Err.Number = 61 And NoTip = False Then
                            If ShowDiskFullReport(SaveFile.Substring(0, 1), NoTip) Then
                                NoTip = True
                                Exit Do
                            End If
                        End If
                    Loop While Err.Number = 61 And NoTip = False
                    PdfDoc.Dispose()
                    PdfDoc = Nothing
                    rtn = rtn + 1
                End If
                ' The first file of each folder sets the folder name and the name-prefix candidate
                ' used by the naming rules.
                If PdfDoc Is Nothing Then
                    PdfDoc = New Aspose.Pdf.Document
                    OldFold = ""
                    PageCount = 1
                    OldFold = IO.Path.GetDirectoryName(FoldFiles)
                    n = InStrRev(OldFold, "\")
                    Fold = Mid(OldFold, n + 1)
                    ' Separators are tried in a fixed order, not by position. For "ABC-12_3", "_"
                    ' is found first, so the prefix is "ABC-12". For a name with none of them, the
                    ' whole base name is kept.
                    FoldHeader = IO.Path.GetFileNameWithoutExtension(FoldFiles)
                    n = InStr(FoldHeader, "_")
                    If n = 0 Then n = InStr(FoldHeader, "-")
                    If n = 0 Then n = InStr(FoldHeader, "(")
                    If n = 0 Then n = InStr(FoldHeader, "（")
                    If n = 0 Then n = InStr(FoldHeader, "#")
                    If n = 0 Then n = InStr(FoldHeader, " ")
                    If n <> 0 Then
                        FoldHeader = Left(FoldHeader, n - 1)
                    End If
                    ' Only rules 1, 2 and 3 assign a name here. Any other value leaves SaveFile as
                    ' it was before this folder.
                    If EachSubFoldSaveInsitu = True Then
                        If NameRule = 1 Then
                            SaveFile = CompletePath & "\" & Fold & ".pdf"
                        ElseIf NameRule = 2 Then
                            SaveFile = CompletePath & "\" & FoldHeader & ".pdf"
                        ElseIf NameRule = 3 Then
                            ' The ByRef counter advances once per output, so the caller receives
                            ' the next free number. Starting from 1 with two folders gives _1 and
                            ' _2, and the counter ends at 3.
                            SaveFile = CompletePath & "\" & BaseName & "_" & BaseNameIndex & ".pdf"
                            BaseNameIndex = BaseNameIndex + 1
                        End If
                    Else
                        If NameRule = 1 Then
                            SaveFile = OutPdfFileOrPath & "\" & Fold & ".pdf"
                        ElseIf NameRule = 2 Then
                            SaveFile = OutPdfFileOrPath & "\" & FoldHeader & ".pdf"
                        ElseIf NameRule = 3 Then
                            SaveFile = OutPdfFileOrPath & "\" & BaseName & "_" & BaseNameIndex & ".pdf"
                            BaseNameIndex = BaseNameIndex + 1
                        End If
                    End If
                    ' The collision check runs on the freshly chosen name. The save at a later
                    ' directory change checks again before writing.
                    If OverWrite = False Then SaveFile = GetSameNewname(SaveFile, Separator)
                End If
                Dim PdfDoc1 As Aspose.Pdf.Document
                On Error Resume Next
                ' A PDF that fails to open causes the current document to be saved, and the file
                ' is opened once more.
                PdfDoc1 = New Aspose.Pdf.Document(FoldFiles)
                If Err.Number <> 0 Then
                    On Error Resume Next
                    PdfDoc.Save(SaveFile)
                    PdfDoc1 = New Aspose.Pdf.Document(FoldFiles)
                End If
                ' All pages of the source are appended, then the source document is disposed of.
                PdfDoc.Pages.Add(PdfDoc1.Pages)
                ProgInfos = "Pdf合并中..." & i + 1 & "/" & Num + 1
                PdfDoc1.Dispose()
                PdfDoc1 = Nothing
                If DelAfter Then
                    On Error Resume Next
                    Kill(FoldFiles)
                End If
                ' At most six source PDFs are merged without IsVLD.
                If IsVLD = False Then
                    If i >= 5 Then
                        Exit For
                    End If
                End If
                Application.DoEvents()
                PageCount = PageCount + 1
            Next
            ' Writes the last folder's document, which no directory change flushed.
            If PdfDoc Is Nothing = False Then
                Do
                    On Error Resume Next
                    PdfDoc.Save(SaveFile)
                    If Err.Number = 61 And NoTip = False Then
                        If ShowDiskFullReport(SaveFile.Substring(0, 1), NoTip) Then
                            NoTip = True
                            Exit Do
                        End If
                    End If
                Loop While Err.Number = 61 And NoTip = False
                PdfDoc.Dispose()
                PdfDoc = Nothing
                rtn = rtn + 1
            End If
            ' The return value becomes the number of merged PDFs written, as in the image variant.
            Num = rtn - 1
        Else
            ' In single-output mode, every found PDF is merged into
            ' OutPdfFileOrPath\GivenSavePdfFilenameOnly.pdf.
            Dim PdfDoc1 As Aspose.Pdf.Document = New Aspose.Pdf.Document
            Dim SaveOnePdfFile As String = OutPdfFileOrPath & "\" & GivenSavePdfFilenameOnly & ".pdf"
            If OverWrite = False Then SaveOnePdfFile = GetSameNewname(SaveOnePdfFile, Separator)
            For i = 0 To Num
                Dim FoldFiles As String = Files(i)
                Dim PdfDoc2 As Aspose.Pdf.Document
                On Error Resume Next
                PdfDoc2 = New Aspose.Pdf.Document(FoldFiles)
                ' On a load failure, the merged document is saved first and the file is opened
                ' once more.
                If Err.Number <> 0 Then
                    On Error Resume Next
                    PdfDoc1.Save(SaveOnePdfFile)
                    PdfDoc2 = New Aspose.Pdf.Document(FoldFiles)
                End If
                PdfDoc1.Pages.Add(PdfDoc2.Pages)
                ProgInfos = "Pdf合并中..." & i + 1 & "/" & Num + 1
                PdfDoc2.Dispose()
                PdfDoc2 = Nothing
                If DelAfter Then
                    On Error Resume Next
                    Kill(FoldFiles)
                End If
                If IsVLD = False Then
                    If i >= 5 Then
                        Exit For
                    End If
                End If
                Application.DoEvents()
            Next
            Do
                On Error Resume Next
                ' The final save uses the output folder's drive letter for the disk-full report.
                PdfDoc1.Save(SaveOnePdfFile)
                If Err.Number = 61 And NoTip = False Then
                    If ShowDiskFullReport(OutPdfFileOrPath.Substring(0, 1), NoTip) Then
                        NoTip = True
                        Exit Do
                    End If
                End If
            Loop While Err.Number = 61 And NoTip = False
            PdfDoc1.Dispose()
            PdfDoc1 = Nothing
        End If
        ' The result counts output PDFs in per-folder mode, and found source files otherwise.
        Return Num + 1
    End Function

End Class
