' Builds PDFs with Aspose.Pdf in four ways: merging a list of PDFs into one, turning the images in
' one folder into one PDF, turning a folder tree of images into one PDF per image, per subfolder
' or for the whole set, and turning a single image into a one-page PDF. Each public method first
' applies the license from PdfLicense. Each image becomes a page sized to the image's width and
' height, with the stamp placed at the page origin. When OverWrite is False, GetSameNewname picks
' an unused output name before anything is saved. Saves retry on error 61 through
' ShowDiskFullReport. DelAfter removes source files, and unlicensed runs (IsVLD False) stop after
' six items.
Imports System.IO

Partial Public Class EvsaRexToolKits

    ''' <summary>
    ''' Merges the PDFs listed one per line in InputPdfFiles into OutPdfFile, in list order. It
    ''' returns whether the merged file was saved.
    ''' </summary>
    Public Function MergePdfsToOnePdf(ByVal InputPdfFiles As String, ByVal OutPdfFile As String, ByVal PdfLicense As String, Optional ByRef IsVLD As Boolean = False, Optional ByRef NoTip As Boolean = False,
                                      Optional DelAfter As Boolean = False, Optional OverWrite As Boolean = True, Optional ByVal Separator As String = "()") As Boolean
        Dim licenseObj As New Aspose.Pdf.License()

        licenseObj.SetLicense(PdfLicense)

        ' Each non-empty line is one PDF path. A blank line becomes an entry that fails to open,
        ' so it adds no pages and is never queued for deletion.
        Dim Pdfs() As String = InputPdfFiles.Split(vbCrLf)

        Dim j As Integer = Pdfs.GetUpperBound(0)
        Dim DonePdfs As New System.Collections.Generic.List(Of String)

        ' dc1 starts with one blank page, and that page is removed only after the loop. Saves made
        ' inside the loop therefore still contain it, while the final save does not.
        Dim dc1 As New Aspose.Pdf.Document
        dc1.Pages.Add()

        ' The unused name is chosen once, before any save, so the partial saves in the loop and
        ' the final save all write the same file.
        If OverWrite = False Then
            OutPdfFile = GetSameNewname(OutPdfFile, Separator)
        End If

        For i As Integer = 0 To j
            ' Strips any line feed the split leaves on an entry, so that each entry is a bare
            ' path.
            Dim sPdf As String = Pdfs(i).Replace(vbLf, "")
            ' On Error Resume Next stays in force for the rest of the procedure, so later failures
            ' such as a bad PDF or a locked file for Kill do not stop the procedure. Running the
            ' statement again on each pass also clears Err before the next check.
            On Error Resume Next
            Dim dc2 As New Aspose.Pdf.Document(sPdf)
            ' If the PDF fails to open, the pages merged so far are saved and the open is tried
            ' once more. If it fails again, dc2 stays Nothing, because it is cleared at the end of
            ' every pass. The Add below then raises, Merged is False and the file is kept.
            If Err.Number <> 0 Then
                On Error Resume Next
                dc1.Save(OutPdfFile)
                dc2 = New Aspose.Pdf.Document(sPdf)
            End If
            Err.Clear()
            ' Appends every page of dc2 after the pages already in dc1, so the output keeps the
            ' list order.
            dc1.Pages.Add(dc2.Pages)
            Dim Merged As Boolean = (Err.Number = 0)
            ProgInfos = "Pdf合并中..." & i + 1 & "/" & j + 1
            dc2.Dispose()
            dc2 = Nothing
            ' Only files whose pages were appended are queued. Deletion waits until the final save
            ' succeeds.
            If DelAfter = True And Merged Then
                On Error Resume Next
                DonePdfs.Add(sPdf)
            End If

            ' Unlicensed runs (IsVLD False) stop after indices 0 to 5, that is six items. The
            ' sixth is still merged and, with DelAfter, deleted after the final save.
            If IsVLD = False And i >= 5 Then Exit For

            Application.DoEvents()
        Next

        ' Page collections are 1-based, so Pages(1) is the blank starter page added before the
        ' loop.
        dc1.Pages.Remove(dc1.Pages(1))
        ' When Save fails with error 61 and prompts are allowed, ShowDiskFullReport is called with
        ' the drive letter. If it returns True, NoTip becomes True and the loop ends with Err
        ' still 61, so Saved is False. If it returns False, the save is retried. Any other error,
        ' or success, ends the loop at once.
        Do
            On Error Resume Next
            dc1.Save(OutPdfFile)
            If Err.Number = 61 And NoTip = False Then
                If ShowDiskFullReport(OutPdfFile.Substring(0, 1), NoTip) = True Then
                    NoTip = True
                    Exit Do
                End If
            Else
                Exit Do
            End If

        Loop While Err.Number = 61 And NoTip = False

        ' The result comes from Err after the save loop, so a failure during merging does not make
        ' the result False.
        Dim Saved As Boolean = (Err.Number = 0)
        If Saved Then
            ' A Kill that fails is skipped under Resume Next, and the remaining files are still
            ' tried.
            For Each sDone As String In DonePdfs
                Kill(sDone)
            Next
        End If

        dc1.Dispose()
        dc1 = Nothing

        Return Saved

    End Function

    ''' <summary>
    ''' Builds one PDF from files directly inside InputOneImageFold, without subfolders. It returns
    ''' False when no file is selected and True once the save loop has finished.
    ''' </summary>
    Public Function ConvertOneImageFoldToOnePdf(ByVal InputOneImageFold As String, ByVal OutPdfFile As String, ByVal PdfLicense As String, Optional ByRef IsVLD As Boolean = False, Optional ByRef NoTip As Boolean = False,
                                                Optional ByVal NameRule As String = "0-指定的输出文件名；1-以其子文件夹命名，2-以其子文件夹内第一个文件名命名；3-以指定基准名+递增系列号命名",
                                                Optional ByVal BaseName As String = "", Optional ByRef nameI As Integer = 1, Optional ByVal ImageType As String = "*.*",
                                                Optional DelAfter As Boolean = False, Optional OverWrite As Boolean = True, Optional ByVal Separator As String = "()") As Boolean

        Dim licenseObj As New Aspose.Pdf.License()
        Dim dc As Aspose.Pdf.Document
        Dim Dirs As String = IO.Path.GetDirectoryName(OutPdfFile)
        Dim PdfName As String = IO.Path.GetFileNameWithoutExtension(OutPdfFile)
        ' Takes the last path segment, for example "D:\Scans\Trip" gives "Trip". It is used by
        ' naming rule 1.
        Dim i As Integer = InStrRev(InputOneImageFold, "\")
        Dim RightFolSortName As String = Mid(InputOneImageFold, i + 1)

        licenseObj.SetLicense(PdfLicense)
        ' Val keeps only the leading number, so the default descriptive text becomes 0 and
        ' OutPdfFile is used as given. Any value other than 1, 2 or 3 behaves the same way.
        NameRule = Val(NameRule)

        ' A multi-type list such as "*.jpg|*.png" cannot be a search pattern, so every file is
        ' listed here and filtered by extension further down.
        Dim Files() As String = Directory.GetFiles(InputOneImageFold, If(ImageType.Contains("|"), "*.*", ImageType),
                System.IO.SearchOption.TopDirectoryOnly)
        Dim j As Integer = Files.GetUpperBound(0)
        If j < 0 Then Return False

        Dim sPdf As String

        ' Rule 1 names the PDF after the folder, and rule 2 after the first listed file. Both put
        ' it in OutPdfFile's directory.
        If NameRule = 1 Then
            OutPdfFile = Dirs & "\" & RightFolSortName & ".pdf"
        Else
            If NameRule = 2 Then
                sPdf = IO.Path.GetFileNameWithoutExtension(Files(0))
                OutPdfFile = Dirs & "\" & sPdf & ".pdf"
            Else
                If NameRule = 3 Then
                    ' With BaseName "Scan" and nameI 4, the result is "Scan_4.pdf" and nameI
                    ' becomes 5. Because nameI is ByRef, the caller's next call gets 5.
                    OutPdfFile = Dirs & "\" & BaseName & "_" & nameI & ".pdf"
                    nameI = nameI + 1
                End If
            End If
        End If

        ' Keeps files whose lowercase extension occurs in ImageType. For example, ".png" is found
        ' in "*.jpg|*.png", while ".txt" is not.
        If ImageType <> "*.*" And ImageType.Contains("|") Then
            Dim Imgs() As String = Nothing
            Dim m As Integer

            For k As Integer = 0 To j
                Dim CurExt As String = IO.Path.GetExtension(Files(k)).ToLower
                If CurExt <> "" AndAlso ImageType.Contains(CurExt) Then
                    ReDim Preserve Imgs(m)
                    Imgs(m) = Files(k)
                    m = m + 1
                End If
            Next

            Erase Files
            ' When m is 0, Files(-1) gives an empty array, the upper bound becomes -1 and the
            ' method returns False.
            ReDim Files(m - 1)
            If Imgs IsNot Nothing Then Imgs.CopyTo(Files, 0)
            Erase Imgs
            Imgs = Nothing
            j = Files.GetUpperBound(0)
            If j < 0 Then Return False
        End If

        If OverWrite = False Then
            OutPdfFile = GetSameNewname(OutPdfFile, Separator)
        End If

        dc = New Aspose.Pdf.Document()
        Dim DoneImgs As New System.Collections.Generic.List(Of String)

        For h As Integer = 0 To j
            Dim imgFile As String = Files(h)

            On Error Resume Next

            Dim imageStamp As New Aspose.Pdf.ImageStamp(imgFile)
            ' If the image cannot be loaded, the pages built so far are saved and the load is
            ' tried once more.
            If Err.Number <> 0 Then
                On Error Resume Next
                dc.Save(OutPdfFile)
                imageStamp = New Aspose.Pdf.ImageStamp(imgFile)
            End If
            Dim Iwidth As Integer = imageStamp.Width
            Dim Iheight As Integer = imageStamp.Height
            ' A page is added for each image, so image h lands on page h+1, since pages are
            ' 1-based. Its size is set to the image's width and height.
            dc.Pages.Add()
            dc.Pages(h + 1).SetPageSize(Iwidth, Iheight)
            ' The stamp sits at the origin as foreground, covering the page that was sized to it.
            imageStamp.XIndent = 0
            imageStamp.YIndent = 0
            imageStamp.Background = False
            dc.Pages(h + 1).AddStamp(imageStamp)
            ProgInfos = "图片转Pdf中..." & h + 1 & "/" & j + 1

            imageStamp = Nothing

            ' Every visited image is queued, and the queue is deleted only when the final save
            ' leaves Err at 0.
            If DelAfter = True Then
                On Error Resume Next
                DoneImgs.Add(imgFile)
            End If

            If IsVLD = False And h >= 5 Then Exit For

            Application.DoEvents()
        Next

        ' Same retry-on-error-61 loop as in MergePdfsToOnePdf.
        Do
            On Error Resume Next

            dc.Save(OutPdfFile)
            If Err.Number = 61 And NoTip = False Then
                If ShowDiskFullReport(OutPdfFile.Substring(0, 1), NoTip) = True Then
                    NoTip = True
                    Exit Do
                End If
            Else
                Exit Do
            End If
        Loop While Err.Number = 61 And NoTip = False

        If Err.Number = 0 Then
            For Each sDone As String In DoneImgs
                Kill(sDone)
            Next
        End If

        dc.Dispose()
        dc = Nothing

        Return True
    End Function

    ''' <summary>
    ''' 转换图片文件夹(及其子文件夹)内的图片文件,成指定PDF文件
    ''' </summary>
    ''' <param name="InputImageFold">输入图片文件夹</param>
    ''' <param name="GivenSavePdfFilenameOnly">[GivenSavePdfFilenameOnly=""]指定汇总图片的PDF文件名</param>
    ''' <param name="InCludeSubFold">[InClude=False]是否包含其子文件夹中的</param>
    ''' <param name="EachImgAsOnePdf">[EachImgAsOnePdf=False]是否每个图片转为与其同名的PDF文件</param>
    ''' <param name="EachImageSaveInsitu">[EachImageSaveInsitu=False]其PDF文件是否保存与图片的同文件夹</param>
    ''' <param name="EachSubFoldAsOnePdf">[EachSubFoldAsOnePdf=False]是否每一子文件夹转换为一个PDF文件</param>
    ''' <param name="EachSubFoldSaveInsitu">[EachSubFoldSaveInsitu=False]其PDF文件是否保存于图片所在子文件夹的上级文件夹中</param>
    Public Function ConvertImageFoldToPdf(ByVal InputImageFold As String, ByVal OutPdfFileOrPath As String, ByVal PdfLicense As String, Optional ByVal GivenSavePdfFilenameOnly As String = "", Optional InCludeSubFold As Boolean = False,
            Optional EachImgAsOnePdf As Boolean = False, Optional EachImageSaveInsitu As Boolean = False, Optional EachSubFoldAsOnePdf As Boolean = False, Optional EachSubFoldSaveInsitu As Boolean = False,
            Optional ByVal EachSubFoldAsOnePdfRenameMode As String = "0-默认", Optional ByRef IsVLD As Boolean = False, Optional ByRef NoTip As Boolean = False,
            Optional ByVal DelAfter As Boolean = False, Optional ByVal OverWrite As Boolean = True, Optional ByVal Separator As String = "()",
            Optional ByVal FileType As String = "*.jpg|*.jpeg|*.bmp|*.png|*.gif|*.tif|*.tiff",
            Optional ByVal EachSubFoldAsOnePdfRenameMode1 As String = "1-子文件名+分隔符+同类图片文件名的首基准名，如Test_DCB.pdf",
            Optional ByVal EachSubFoldAsOnePdfRenameMode2 As String = "2-同类图片文件名的首基准名，如DCB_1.jP DCB_2.P..,最终文件名为DCB.pdf") As Integer

        Dim licenseObj As New Aspose.Pdf.License()

        licenseObj.SetLicense(PdfLicense)

        Dim Files() As String
        Dim FileTypeName As String = "*.*"
        Dim FileTypeFilter As Boolean
        Dim CurFileExtName As String
        Dim OutPDFfilename As String
        Dim OnePdf As Aspose.Pdf.Document
        Dim PdfImage As Aspose.Pdf.ImageStamp
        Dim Width As Integer
        Dim Height As Integer

        ' A single pattern such as "*.png" goes straight to GetFiles. A list containing "|" lists
        ' everything and sets FileTypeFilter. An empty FileType lists everything unfiltered.
        If FileType <> "" And Not FileType.Contains("|") Then
            FileTypeName = FileType
        ElseIf FileType <> "" Then
            FileTypeFilter = True
        End If

        ' AllDirectories also collects images from every nested folder. The per-subfolder mode
        ' depends on this to see more than one folder.
        If InCludeSubFold Then
            Files = Directory.GetFiles(InputImageFold, FileTypeName, IO.SearchOption.AllDirectories)
        Else
            Files = Directory.GetFiles(InputImageFold, FileTypeName, IO.SearchOption.TopDirectoryOnly)
        End If

        ' Val reduces the mode text to its leading number. The default gives 0, and any value
        ' other than 0 or 1 is treated as mode 2.
        EachSubFoldAsOnePdfRenameMode = Val(EachSubFoldAsOnePdfRenameMode)

        Dim j As Integer = Files.GetUpperBound(0)

        If FileTypeFilter = True Then
            Dim Imgs() As String = Nothing
            Dim Selectcounts As Integer

            For k As Integer = 0 To j
                CurFileExtName = IO.Path.GetExtension(Files(k)).ToLower
                ' The match is a substring test on the FileType text. For example, ".gif" matches
                ' because "*.gif" contains it.
                If CurFileExtName <> "" AndAlso FileType.Contains(CurFileExtName) Then
                    ReDim Preserve Imgs(Selectcounts)
                    Imgs(Selectcounts) = Files(k)
                    Selectcounts = Selectcounts + 1
                End If
                ProgInfos = "图像文件筛选中..." & k + 1 & "/" & j + 1
                Application.DoEvents()
            Next

            Erase Files
            ' With no match, Selectcounts is 0, Files becomes empty, j is -1 and the method
            ' returns 0.
            ReDim Files(Selectcounts - 1)
            If Imgs IsNot Nothing Then Imgs.CopyTo(Files, 0)
            Erase Imgs
            Imgs = Nothing
            j = Files.GetUpperBound(0)
        End If

        If j < 0 Then Return 0
        ' Each image gets its own one-page PDF named after the image. It goes beside the image
        ' when EachImageSaveInsitu is set, otherwise into OutPdfFileOrPath.
        If EachImgAsOnePdf Then
            For i As Integer = 0 To j
                OnePdf = New Aspose.Pdf.Document()
                Dim ImgFile As String = Files(i)
                PdfImage = New Aspose.Pdf.ImageStamp(ImgFile)
                Width = PdfImage.Width
                Height = PdfImage.Height
                OnePdf.Pages.Add()
                OnePdf.Pages(1).SetPageSize(Width, Height)
                PdfImage.XIndent = 0
                PdfImage.YIndent = 0
                PdfImage.Background = False
                OnePdf.Pages(1).AddStamp(PdfImage)
                ProgInfos = "图片转Pdf中..." & i + 1 & "/" & j + 1
                If EachImageSaveInsitu Then
                    OutPDFfilename = IO.Path.GetDirectoryName(ImgFile) & "\" & IO.Path.GetFileNameWithoutExtension(ImgFile) & ".pdf"
                Else
                    OutPDFfilename = OutPdfFileOrPath & "\" & IO.Path.GetFileNameWithoutExtension(ImgFile) & ".pdf"
                End If
                If OverWrite = False Then
                    OutPDFfilename = GetSameNewname(OutPDFfilename, Separator)
                End If
                Do
                    On Error Resume Next
                    OnePdf.Save(OutPDFfilename)
                    If Err.Number = 61 And NoTip = False Then
                        If ShowDiskFullReport(OutPDFfilename.Substring(0, 1), NoTip) = True Then
                            NoTip = True
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                Loop While Err.Number = 61 And NoTip = False
                OnePdf.Dispose()
                OnePdf = Nothing
                PdfImage = Nothing

                ' In this mode each image is deleted right after its own save attempt, without
                ' checking Err.
                If DelAfter = True Then
                    On Error Resume Next
                    Kill(ImgFile)
                End If

                ' The returned count is still j+1, the number of selected images, even when the
                ' loop stops early.
                If IsVLD = False And i >= 5 Then Exit For

                System.Windows.Forms.Application.DoEvents()
            Next
        Else
            ' Files are grouped by their directory in the order GetFiles returns them. When the
            ' directory changes, the finished document is saved and a new one is started.
            If EachSubFoldAsOnePdf Then
                Dim OnePDFbyFold As Aspose.Pdf.Document
                Dim CurDir As String
                Dim CurDirFolname As String
                Dim OutPDFbyFoldFile As String
                Dim TstStr As String
                Dim i As Integer
                Dim Pos As Integer
                Dim FileCounts As Integer
                Dim PdfPages As Integer

                OnePDFbyFold = Nothing
                CurDir = ""
                OutPDFbyFoldFile = ""

                For i = 0 To j
                    Dim Selectfile As String = Files(i)
                    CurFileExtName = IO.Path.GetDirectoryName(Selectfile)
                    ' CurDir is empty only before the first file, so nothing is saved on the first
                    ' pass.
                    If CurDir <> CurFileExtName And CurDir <> "" Then
                        If OverWrite = False Then
                            OutPDFbyFoldFile = GetSameNewname(OutPDFbyFoldFile, Separator)
                        End If
                        Do
                            On Error Resume Next
                            OnePDFbyFold.Save(OutPDFbyFoldFile)
                            If Err.Number = 61 And NoTip = False Then
                                If ShowDiskFullReport(OutPDFbyFoldFile.Substring(0, 1), NoTip) = True Then
                                    NoTip = True
                                    Exit Do
                                End If
                            Else
                                Exit Do
                            End If
                        Loop While Err.Number = 61 And NoTip = False
                        OnePDFbyFold.Dispose()
                        OnePDFbyFold = Nothing

                        ' FileCounts counts folder PDFs, and it becomes the method's return value.
                        FileCounts = FileCounts + 1
                    End If

                    ' A new document is needed at the start, or after the previous folder's
                    ' document was saved and cleared.
                    If OnePDFbyFold Is Nothing Then
                        OnePDFbyFold = New Aspose.Pdf.Document()
                        CurDir = ""
                        PdfPages = 1
                        CurDir = IO.Path.GetDirectoryName(Selectfile)
                        Pos = InStrRev(CurDir, "\")
                        CurDirFolname = Mid(CurDir, Pos + 1)
                        TstStr = IO.Path.GetFileNameWithoutExtension(Selectfile)
                        ' The name prefix is cut at the first "_", otherwise the first "-", "(",
                        ' full-width "（", "#" or space, checked in that order. "DCB_1" gives
                        ' "DCB", "IMG 002" gives "IMG", and a name with none of these is kept
                        ' whole.
                        Pos = InStr(TstStr, "_")
                        If Pos = 0 Then
                            Pos = InStr(TstStr, "-")
                        End If
                        If Pos = 0 Then
                            Pos = InStr(TstStr, "(")
                        End If
                        If Pos = 0 Then
                            Pos = InStr(TstStr, "（")
                        End If
                        If Pos = 0 Then
                            Pos = InStr(TstStr, "#")
                        End If
                        If Pos = 0 Then
                            Pos = InStr(TstStr, " ")
                        End If
                        If Pos Then
                            TstStr = Left(TstStr, Pos - 1)
                        End If

                        ' In-place mode 0 saves "D:\Pics\Trip" as "D:\Pics\Trip.pdf", next to the
                        ' folder. Mode 1 appends Separator and the prefix, so with "_" it gives
                        ' "D:\Pics\Trip_DCB.pdf". Mode 2 uses only the prefix in the parent
                        ' folder.
                        If EachSubFoldSaveInsitu Then
                            If EachSubFoldAsOnePdfRenameMode = 0 Then
                                OutPDFbyFoldFile = CurDir & ".pdf"
                            Else
                                If EachSubFoldAsOnePdfRenameMode = 1 Then
                                    OutPDFbyFoldFile = CurDir & Separator & TstStr & ".pdf"
                                Else '2
                                    Pos = InStrRev(CurDir, "\")
                                    OutPDFbyFoldFile = Microsoft.VisualBasic.Left(CurDir, Pos) & "\" & TstStr & ".pdf"
                                End If
                            End If
                        Else
                            ' Without in-place saving, the same three name forms are placed in
                            ' OutPdfFileOrPath, using just the folder's own name.
                            If EachSubFoldAsOnePdfRenameMode = 0 Then
                                OutPDFbyFoldFile = OutPdfFileOrPath & "\" & CurDirFolname & ".pdf"
                            Else
                                If EachSubFoldAsOnePdfRenameMode = 1 Then
                                    OutPDFbyFoldFile = OutPdfFileOrPath & "\" & CurDirFolname & Separator & TstStr & ".pdf"
                                Else '2
                                    OutPDFbyFoldFile = OutPdfFileOrPath & "\" & TstStr & ".pdf"
                                End If
                            End If
                        End If

                        If OverWrite = False Then
                            OutPDFbyFoldFile = GetSameNewname(OutPDFbyFoldFile, Separator)
                        End If
                    End If

                    On Error Resume Next

                    Dim imageStamp As New Aspose.Pdf.ImageStamp(Selectfile)
                    If Err.Number <> 0 Then
                        On Error Resume Next
                        OnePDFbyFold.Save(OutPDFbyFoldFile)
                        imageStamp = New Aspose.Pdf.ImageStamp(Selectfile)
                    End If
                    Dim Iwidth As Integer = imageStamp.Width
                    Dim Iheight As Integer = imageStamp.Height
                    OnePDFbyFold.Pages.Add()
                    ' PdfPages restarts at 1 for each folder's document and grows by one per
                    ' image, so it tracks the page just added.
                    OnePDFbyFold.Pages(PdfPages).SetPageSize(Iwidth, Iheight)
                    imageStamp.XIndent = 0
                    imageStamp.YIndent = 0
                    imageStamp.Background = False
                    OnePDFbyFold.Pages(PdfPages).AddStamp(imageStamp)
                    ProgInfos = "图片转Pdf中..." & i + 1 & "/" & j + 1

                    imageStamp = Nothing

                    ' Here each image is deleted right after its page is added, before its
                    ' folder's PDF is saved.
                    If DelAfter = True Then
                        On Error Resume Next

                        Kill(Selectfile)
                    End If

                    If IsVLD = False And i >= 5 Then Exit For
                    Application.DoEvents()
                    PdfPages = PdfPages + 1
                Next
                ' Saves the last folder's document, which no directory change will trigger.
                If OnePDFbyFold Is Nothing = False Then
                    Do
                        On Error Resume Next
                        OnePDFbyFold.Save(OutPDFbyFoldFile)
                        If Err.Number = 61 And NoTip = False Then
                            If ShowDiskFullReport(OutPDFbyFoldFile.Substring(0, 1), NoTip) = True Then
                                NoTip = True
                                Exit Do
                            End If
                        Else
                            Exit Do
                        End If
                    Loop While Err.Number = 61 And NoTip = False
                    OnePDFbyFold.Dispose()
                    OnePDFbyFold = Nothing

                    FileCounts = FileCounts + 1

                End If
                ' Makes the final return equal to the number of folder PDFs instead of the number
                ' of images.
                j = FileCounts - 1

            Else
                ' All selected images go into one PDF named GivenSavePdfFilenameOnly inside
                ' OutPdfFileOrPath. Image i goes on page i+1.
                Dim OnePDFbyFold As New Aspose.Pdf.Document()
                Dim OutPDFbyFoldFile As String = OutPdfFileOrPath & "\" & GivenSavePdfFilenameOnly & ".pdf"
                Dim DoneImgs As New System.Collections.Generic.List(Of String)
                If OverWrite = False Then
                    OutPDFbyFoldFile = GetSameNewname(OutPDFbyFoldFile, Separator)
                End If

                For i As Integer = 0 To j
                    Dim Selectfile As String = Files(i)

                    On Error Resume Next

                    Dim imageStamp As New Aspose.Pdf.ImageStamp(Selectfile)
                    If Err.Number <> 0 Then
                        On Error Resume Next
                        OnePDFbyFold.Save(OutPDFbyFoldFile)
                        imageStamp = New Aspose.Pdf.ImageStamp(Selectfile)
                    End If
                    Dim Iwidth As Integer = imageStamp.Width
                    Dim Iheight As Integer = imageStamp.Height
                    OnePDFbyFold.Pages.Add()
                    OnePDFbyFold.Pages(i + 1).SetPageSize(Iwidth, Iheight)
                    imageStamp.XIndent = 0
                    imageStamp.YIndent = 0
                    imageStamp.Background = False
                    OnePDFbyFold.Pages(i + 1).AddStamp(imageStamp)
                    ProgInfos = "图片转Pdf中..." & i + 1 & "/" & j + 1

                    imageStamp = Nothing

                    If DelAfter = True Then
                        On Error Resume Next

                        DoneImgs.Add(Selectfile)
                    End If

                    If IsVLD = False And i >= 5 Then Exit For

                    Application.DoEvents()
                Next

                Do
                    On Error Resume Next
                    OnePDFbyFold.Save(OutPDFbyFoldFile)
                    If Err.Number = 61 And NoTip = False Then
                        ' The disk-full report here takes its drive letter from OutPdfFileOrPath,
                        ' not from the final file name.
                        If ShowDiskFullReport(OutPdfFileOrPath.Substring(0, 1), NoTip) = True Then
                            NoTip = True
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                Loop While Err.Number = 61 And NoTip = False

                If Err.Number = 0 Then
                    For Each sDone As String In DoneImgs
                        Kill(sDone)
                    Next
                End If

                OnePDFbyFold.Dispose()
                OnePDFbyFold = Nothing
            End If

        End If

        ' Returns 0 when nothing was selected. Otherwise it returns the image count, or the number
        ' of folder PDFs in per-subfolder mode.
        Return j + 1

    End Function

    ''' <summary>
    ''' Returns InputFile when no file exists there. Otherwise it appends an increasing number until
    ''' the name is free.
    ''' </summary>
    Private Function GetSameNewname(ByVal InputFile As String, Optional ByVal Separator As String = "()") As String
        If Dir(InputFile) = "" Then Return InputFile
        Dim n As Integer
        Dim Dirs As String = IO.Path.GetDirectoryName(InputFile)
        Dim FileNames As String = IO.Path.GetFileNameWithoutExtension(InputFile)
        Dim Fileexts As String = IO.Path.GetExtension(InputFile)
        Dim NewFile As String
        ' If "C:\Out\a.pdf" exists, the default separator gives "C:\Out\a(1).pdf", then "a(2).pdf"
        ' and so on. Separator "_" gives "a_1.pdf".
        Do
            n += 1

            If Separator = "()" Then
                NewFile = Dirs & "\" & FileNames & "(" & n & ")" & Fileexts
            Else
                NewFile = Dirs & "\" & FileNames & Separator & n & Fileexts
            End If
            Application.DoEvents()
        Loop While Dir(NewFile) <> ""

        Return NewFile
    End Function


    ''' <summary>
    ''' Makes a one-page PDF sized to a single image and returns True once the save loop ends.
    ''' </summary>
    Public Function ConvertImageToPdf(ByVal InputImageFile As String, ByVal OutPdfFile As String, ByVal PdfLicense As String, Optional ByRef NoTip As Boolean = False, Optional DelAfter As Boolean = False, Optional OverWrite As Boolean = True, Optional ByVal Separator As String = "()") As Boolean

        Dim licenseObj As New Aspose.Pdf.License()

        licenseObj.SetLicense(PdfLicense)

        Dim OnePdf As New Aspose.Pdf.Document()

        ' Create a new image stamp using an image
        Dim PdfImage As New Aspose.Pdf.ImageStamp(InputImageFile)
        ' Get image width
        Dim Width As Integer = PdfImage.Width
        ' Get image height
        Dim Height As Integer = PdfImage.Height

        ' The unused name is chosen after the image has loaded, so a load failure raises before
        ' any naming or saving.
        If OverWrite = False Then
            OutPdfFile = GetSameNewname(OutPdfFile, Separator)
        End If

        OnePdf.Pages.Add()
        OnePdf.Pages(1).SetPageSize(Width, Height)
        PdfImage.XIndent = 0
        PdfImage.YIndent = 0
        PdfImage.Background = False
        OnePdf.Pages(1).AddStamp(PdfImage)
        Do
            On Error Resume Next
            OnePdf.Save(OutPdfFile)
            If Err.Number = 61 And NoTip = False Then
                If ShowDiskFullReport(OutPdfFile.Substring(0, 1), NoTip) = True Then
                    NoTip = True
                    Exit Do
                End If
            Else
                Exit Do
            End If
        Loop While Err.Number = 61 And NoTip = False

        OnePdf.Dispose()
        OnePdf = Nothing
        PdfImage = Nothing

        ' The image is deleted only when Err is 0 after the save loop. A disk-full exit, where Err
        ' is 61, keeps it.
        If DelAfter = True And Err.Number = 0 Then
            On Error Resume Next
            Kill(InputImageFile)
        End If

        Return True
    End Function

End Class
