' Splits one PDF into separate files or cropped pieces according to the mode chosen in
' CmbSplitPdf, and reports progress in row Pi of PageGrid. SplitPdfs walks the pages once and, for
' most modes, writes each page, chunk or range from the source path into SavePath with
' PdfFileEditor.Extract. In modes 7 and 8 each extracted range file is cut into bands, rewritten,
' and finally merged into one file in SavePath's parent folder. In mode 9 the chosen pages are
' gathered in memory and handed to SplitPdfByRowCol. Disk-full error 61 asks the user to retry or
' cancel, and GetPrintingInfos.Abort ends the loop early.
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' PdfFile is the source, SavePath the output folder, Pi the grid row for status, and
    ''' PageRanges the range text used by modes 0, 7, 8 and 9.
    ''' </summary>
    Private Function SplitPdfs(PdfFile As String, SavePath As String, Pi As Integer, Optional PageRanges As String = "") As Integer
        Dim F As New Aspose.Pdf.Document(PdfFile), i As Integer, k As Integer, RG() As String
        ' F gives the page count and supplies page objects in mode 9; the other modes extract by
        ' reading PdfFile from disk again.
        F.Decrypt()
        Dim FN As String = Path.GetFileNameWithoutExtension(PdfFile), PageCount As Integer
        ' Range mode is on only when range text was given and the mode is not 1.
        Dim IsPW As Boolean = (PageRanges <> "") And (CmbSplitPdf.SelectedIndex <> 1)
        Dim Allcount As Integer, PWord As String = "", RR() As String = Nothing
        Dim offset1, offset2, width1, height1, n As Integer
        Dim d1 As Boolean = TPdfToImagesRange.Text.Trim.ToLower.Contains("d1") ''上，下
        Dim d2 As Boolean = TPdfToImagesRange.Text.Trim.ToLower.Contains("d2") '左，右
        PageCount = F.Pages.Count

        ' Pages per chunk for mode 5, rounded by Convert.ToInt32 to the nearest even integer on a
        ' tie: 10 pages with NPdfSplitN = 4 gives 2.5, so n = 2 and the loop writes five 2-page
        ' files.
        n = Convert.ToInt32(PageCount / NPdfSplitN.Value)
        If CmbSplitPdf.SelectedIndex = 6 Then
            ' Size in megabytes, rounded on assignment to Int64; mode 6 then uses size divided by
            ' NPdfSplitN as the chunk length in pages, so a 20 MB file with NPdfSplitN = 4 gives
            ' 5-page chunks.
            Dim fsize As Int64 = FileLen(PdfFile) / 1024 / 1024
            n = Convert.ToInt32(fsize / NPdfSplitN.Value)
        End If
        Allcount = PageCount
        PageGrid.Rows(Pi).Cells(4).Value = PageCount
        Application.DoEvents()

        If IsPW Then
            ' RR holds "from-to" strings, and k is its last index, which the range branch loops up
            ' to.
            If CmbSplitPdf.SelectedIndex = 0 Or CmbSplitPdf.SelectedIndex >= 7 Then
                RR = GetPageRanges(PageRanges, PageCount)
                k = RR.GetUpperBound(0)
            End If
        End If
        ' OpdfD collects the cropped pieces of one range in modes 7 and 8 and is replaced by a new
        ' document after each save.
        Dim CanSplite As Boolean = True, SPdf As New Aspose.Pdf.Facades.PdfFileEditor, OpdfD As New Aspose.Pdf.Document
        ' b stores the rewritten range files for the final merge in modes 7 and 8; i counts them
        ' and is also the next free slot.
        Dim b(PageCount) As String
        Dim SbF As Integer = 0
        Dim FF As Integer = 1, FL As Integer = PageCount, Pgap As Integer = 1  ''定义默认变量
        Dim PdfN As Aspose.Pdf.Document = Nothing, NtB As Boolean
        ' NtB is set only for mode 9, where pages are copied into PdfN instead of being extracted
        ' to files.
        If CmbSplitPdf.SelectedIndex = 9 Then
            PdfN = New Aspose.Pdf.Document
            NtB = True
        End If

        ' Modes 4, 5, 6 and the range modes move this counter inside the body, so Next then skips
        ' to the first page after the block just written.
        For I_PdfPagesToSplit As Integer = 1 To PageCount
RetryPage:
            PageGrid.Rows(Pi).Cells(8).Value = "Pdf拆分中..." & I_PdfPagesToSplit & "/" & PageCount
            Application.DoEvents()

            CanSplite = False
            ' Each page becomes its own file, named after the source: page 3 of report.pdf becomes
            ' report-3.pdf.
            If CmbSplitPdf.SelectedIndex = 1 Then ''一页
                CanSplite = False
                If NtB Then
                    PdfN.Pages.Add(F.Pages(I_PdfPagesToSplit))
                Else
                    On Error Resume Next
                    SPdf.Extract(PdfFile, I_PdfPagesToSplit, I_PdfPagesToSplit, SavePath & "/" & FN & "-" & I_PdfPagesToSplit & ".pdf")
                End If
                SbF += 1
            ElseIf CmbSplitPdf.SelectedIndex = 2 Then
                ' Odd pages only; the even-page branch below mirrors it with Mod 2 = 0.
                CanSplite = (I_PdfPagesToSplit Mod 2 = 1)
                If CanSplite Then
                    If NtB Then
                        PdfN.Pages.Add(F.Pages(I_PdfPagesToSplit))
                    Else
                        On Error Resume Next
                        SPdf.Extract(PdfFile, I_PdfPagesToSplit, I_PdfPagesToSplit, SavePath & "/" & FN & "-" & I_PdfPagesToSplit & ".pdf")
                    End If

                    SbF += 1
                End If
                CanSplite = False
            ElseIf CmbSplitPdf.SelectedIndex = 3 Then
                CanSplite = I_PdfPagesToSplit Mod 2 = 0
                If CanSplite Then
                    If NtB Then
                        PdfN.Pages.Add(F.Pages(I_PdfPagesToSplit))
                    Else
                        On Error Resume Next
                        SPdf.Extract(PdfFile, I_PdfPagesToSplit, I_PdfPagesToSplit, SavePath & "/" & FN & "-" & I_PdfPagesToSplit & ".pdf")
                    End If

                    SbF += 1
                End If
                CanSplite = False
            ElseIf CmbSplitPdf.SelectedIndex = 4 Then  ''按張數；如：1-2-3
                If NtB Then
                    ' The end is capped at PageCount so the last block never asks for pages that
                    ' do not exist.
                    Dim MxPage As Integer = I_PdfPagesToSplit + NPdfSplitN.Value - 1
                    If MxPage > PageCount Then MxPage = PageCount
                    For kkm As Integer = I_PdfPagesToSplit To MxPage
                        On Error Resume Next
                        PdfN.Pages.Add(F.Pages(kkm))
                    Next
                Else
                    On Error Resume Next
                    SPdf.Extract(PdfFile, I_PdfPagesToSplit, I_PdfPagesToSplit + NPdfSplitN.Value - 1, SavePath & "/" & FN & "-" & I_PdfPagesToSplit & "--" & (I_PdfPagesToSplit + NPdfSplitN.Value - 1) & ".pdf")
                    ' If the full block fails, the remainder up to the last page is written as one
                    ' file, and the counter is pushed past PageCount so the loop ends.
                    If Err.Number <> 0 Then
                        On Error Resume Next
                        SPdf.Extract(PdfFile, I_PdfPagesToSplit, PageCount, SavePath & "/" & FN & "-" & I_PdfPagesToSplit & "--" & PageCount & ".pdf")
                        I_PdfPagesToSplit = PageCount + 1
                    End If
                End If
                ' With NPdfSplitN = 3 the counter goes from 1 to 3 here, and Next makes it 4, so
                ' the blocks are 1-3, 4-6, and so on.
                I_PdfPagesToSplit += NPdfSplitN.Value - 1
                CanSplite = False
                SbF += 1
            ElseIf CmbSplitPdf.SelectedIndex = 5 Or CmbSplitPdf.SelectedIndex = 6 Then ''拆分份数
                If NtB Then
                    Dim MxPage As Integer = I_PdfPagesToSplit + n - 1
                    If MxPage > PageCount Then MxPage = PageCount
                    For kkm As Integer = I_PdfPagesToSplit To MxPage
                        PdfN.Pages.Add(F.Pages(kkm))
                    Next
                Else
                    On Error Resume Next
                    SPdf.Extract(PdfFile, I_PdfPagesToSplit, I_PdfPagesToSplit + n - 1, SavePath & "/" & FN & "-" & I_PdfPagesToSplit & "--" & (I_PdfPagesToSplit + n - 1) & ".pdf")
                    If Err.Number <> 0 Then
                        On Error Resume Next
                        SPdf.Extract(PdfFile, I_PdfPagesToSplit, PageCount, SavePath & "/" & FN & "-" & I_PdfPagesToSplit & "--" & PageCount & ".pdf")
                        I_PdfPagesToSplit = PageCount + 1
                    End If
                End If
                ' Same stepping as mode 4, using n as the block length.
                I_PdfPagesToSplit += n - 1
                CanSplite = False
                SbF += 1
                CanSplite = False
            Else
                CanSplite = False
                ' The first range that contains the current page wins, and RG keeps that range's
                ' two ends for the extraction below.
                For Q = 0 To k
                    RG = RR(Q).Split("-")
                    If (I_PdfPagesToSplit >= Val(RG(0))) And (I_PdfPagesToSplit <= Val(RG(1))) Then
                        CanSplite = True
                        If NtB Then
                            PdfN.Pages.Add(F.Pages(I_PdfPagesToSplit))
                        End If
                        Exit For
                    End If
                Next
                If CanSplite And (Not NtB) Then
                    Dim FP As Integer = Val(RG(0)), TP As Integer = Val(RG(1))
                    Dim TmpFile As String
                    TmpFile = SavePath & "/" & FN & "-" & FP & "--" & TP & ".pdf"
                    On Error Resume Next
                    SPdf.Extract(PdfFile, FP, TP, TmpFile)
                    ' Error 61 is the disk-full error; choosing Cancel stops the loop and
                    ' takes back the output count.
                    If Err.Number = 61 And (Not GetPrintingInfos.Abort) Then ''磁盤不足
                        ' The prompt names the drive by the first character of SavePath; choosing
                        ' Retry falls through and continues.
                        ResultCode = MsgBox(SavePath.Substring(0, 1) & "盘空间不足，请释放磁盘空间后重试保存！", MsgBoxStyle.RetryCancel, "消息")
                        If ResultCode = vbCancel Then ''如果按取消按钮，则停止循环。
                            Err.Clear()
                            SbF -= 1
                            Exit For
                        End If
                    End If
                    ' Modes 7 and 8 reopen the extracted range file and replace it with a version
                    ' in which every page is cut into NPdfSplitN + 1 pieces.
                    If CmbSplitPdf.SelectedIndex >= 7 And CmbSplitPdf.SelectedIndex <= 8 Then
                        Dim nx As Integer = NPdfSplitN.Value + 1
                        If CmbSplitPdf.SelectedIndex = 9 Then nx = NPdfSplitN.Value
                        Dim NewPdfDoc As New Aspose.Pdf.Document(TmpFile)
                        Dim g As Integer = NPdfSplitN.Value
                        If CmbSplitPdf.SelectedIndex = 9 Then g = NPdfSplitN.Value - 1
                        ' TP becomes the page count of the extracted file: range 3-5 gives 3
                        ' pages, numbered 1 to 3 in NewPdfDoc.
                        TP = TP - FP + 1
                        For PgIndex As Integer = 1 To TP
                            offset1 = 0
                            offset2 = 0
                            width1 = NewPdfDoc.Pages(PgIndex).PageInfo.Width
                            height1 = NewPdfDoc.Pages(PgIndex).PageInfo.Height
                            Select Case CmbSplitPdf.SelectedIndex
                                Case 7 ''1行x2列
                                    ' Horizontal bands: an 842-point page with nx = 2 gives two
                                    ' 421-point bands. Offset2 starts at 0, the bottom edge in PDF
                                    ' coordinates, so the first band is the lowest one.
                                    height1 = height1 / nx
                                    For kk As Integer = 0 To g
                                        Dim rect1 = New Aspose.Pdf.Rectangle(offset1, offset2, offset1 + width1, offset2 + height1, True)
                                        Dim newDoc As Aspose.Pdf.Document = New Aspose.Pdf.Document()
                                        newDoc.Pages.Add(NewPdfDoc.Pages(PgIndex))
                                        newDoc.Pages(1).CropBox = rect1
                                        If CmbSplitPdf.SelectedIndex = 9 Then
                                            MergeSplitPdf(OpdfD, newDoc.Pages(1), g + 1, NewPdfDoc.Pages(PgIndex).PageInfo.Height)
                                        Else
                                            ' Pieces after the first go in before this page's
                                            ' earlier pieces, so each page's top band ends up
                                            ' before its bottom band.
                                            If kk = 0 Then
                                                OpdfD.Pages.Add(newDoc.Pages(1))
                                            Else
                                                ' Tracing three bands on an empty OpdfD: kk=0 adds
                                                ' p0; kk=1 inserts at 1, giving [p1,p0]; kk=2
                                                ' inserts at 1, giving [p2,p1,p0].
                                                OpdfD.Pages.Insert(OpdfD.Pages.Count - kk + 1, newDoc.Pages(1))
                                            End If
                                        End If

                                        offset2 += height1
                                    Next
                                Case 8 ''1列x2行
                                    ' Vertical strips, appended left to right as offset1 grows by
                                    ' one strip width.
                                    width1 = width1 / nx
                                    For kk As Integer = 0 To g
                                        Dim rect1 = New Aspose.Pdf.Rectangle(offset1, offset2, offset1 + width1, offset2 + height1, True)
                                        Dim newDoc As Aspose.Pdf.Document = New Aspose.Pdf.Document()
                                        newDoc.Pages.Add(NewPdfDoc.Pages(PgIndex))
                                        newDoc.Pages(1).CropBox = rect1
                                        OpdfD.Pages.Add(newDoc.Pages(1))

                                        offset1 += width1
                                    Next
                            End Select
                        Next
                        On Error Resume Next
                        ' The cut pages overwrite the range's temporary file, whose path is then
                        ' recorded in b for the final merge.
                        OpdfD.Save(TmpFile)
                        OpdfD.Dispose()
                        OpdfD = Nothing
                        OpdfD = New Aspose.Pdf.Document()
                        b(i) = TmpFile
                        i += 1
                    End If
                    ' The range is done once: its other pages would extract and cut it again.
                    I_PdfPagesToSplit = Val(RG(1))
                End If
            End If
            Application.DoEvents()
            ' This check runs after every page, so a disk-full error from any branch gets the same
            ' prompt; Cancel removes the output just counted.
            If Err.Number = 61 And (Not GetPrintingInfos.Abort) Then ''磁盤不足
                ResultCode = MsgBox(SavePath.Substring(0, 1) & "盘空间不足，请释放磁盘空间后重试保存！", MsgBoxStyle.RetryCancel, "消息")
                If ResultCode = vbCancel Then ''如果按取消按钮，则停止循环。
                    Err.Clear()
                    SbF -= 1
                    Exit For
                End If
            End If
            ' When error 61 is still set, the user chose Retry, and the same page is processed
            ' again.
            If Err.Number = 61 And (Not GetPrintingInfos.Abort) Then GoTo RetryPage
            ' Without validation, work stops once outputs pass half the page count (the 6th output
            ' of a 10-page file); an abort also jumps out.
            If ((Not 通用.IsValidated) And (SbF > Allcount / 2)) Or GetPrintingInfos.Abort Then
                GoTo Ldbj
            End If
            Application.DoEvents()
        Next
        ' This status is written only when the loop runs to the end; jumps to Ldbj skip it.
        PageGrid.Rows(Pi).Cells(8).Value = "Ok；共拆分/分割" & SbF
Ldbj:
        If CmbSplitPdf.SelectedIndex >= 7 And CmbSplitPdf.SelectedIndex <= 8 Then
            OpdfD = New Aspose.Pdf.Document
            ' Unfilled slots of b are Nothing, which VB compares as equal to "", so they are
            ' skipped.
            For m = 0 To i
                If b(m) <> "" Then
                    Dim KKN As New Aspose.Pdf.Document(b(m))
                    OpdfD.Pages.Add(KKN.Pages)
                End If
            Next
            ' LeftPath is the part of SavePath up to and including its last "/", so the merged
            ' file lands beside the split folder.
            Pos = InStrRev(SavePath, "/")
            Dim LeftPath As String = Strings.Left(SavePath, Pos)
            On Error Resume Next
            OpdfD.Save(LeftPath & "/" & FN & ".pdf")
            OpdfD.Dispose()
            ' The split folder is removed when the result is saved elsewhere and the user did not
            ' ask to keep the pieces.
            If ChSaveAs.Checked And Not ChKeepSplit.Checked Then
                Directory.Delete(SavePath, True)
            End If
        ElseIf CmbSplitPdf.SelectedIndex = 9 Then
            Pos = InStrRev(SavePath, "/")
            Dim LeftPath As String = Strings.Left(SavePath, Pos)
            ' The gathered pages pass through a temporary file in the application folder, which
            ' SplitPdfByRowCol reads together with the row and column counts.
            PdfN.Save(通用.AppPath & "/Tmp.pdf")
            PdfN.Dispose()
            PdfN = Nothing
            SplitPdfByRowCol(通用.AppPath & "/Tmp.pdf", LeftPath & "/" & FN & ".pdf", Pi, NPdfSplitN.Value, NPdfSplitCol.Value)
            ' The reported count is rows times columns, not the number of pages processed.
            SbF = NPdfSplitN.Value * NPdfSplitCol.Value
            If ChKeepSplit.Checked Then
                Dim SPdfn As New Aspose.Pdf.Facades.PdfFileEditor, nZPDFt As New Aspose.Pdf.Document((LeftPath & "/" & FN & ".pdf"))
                ' The merged file is opened only to read its page count; each of its pages is then
                ' extracted to SavePath as FN-n.pdf.
                Dim ZPageCount As Integer = nZPDFt.Pages.Count
                nZPDFt.Dispose()
                For ZPage As Integer = 1 To ZPageCount
                    On Error Resume Next
                    SPdfn.Extract((LeftPath & "/" & FN & ".pdf"), ZPage, ZPage, SavePath & "/" & FN & "-" & ZPage & ".pdf")
                    PageGrid.Rows(Pi).Cells(8).Value = "拆分分割后的子文档中..." & ZPage & "/" & ZPageCount
                    If GetPrintingInfos.Abort Then Exit For
                Next
            Else
                If ChSaveAs.Checked And Not ChKeepSplit.Checked Then
                    Directory.Delete(SavePath, True)
                End If
            End If

            PageGrid.Rows(Pi).Cells(8).Value = "Ok；共拆分/分割" & SbF
        End If
    End Function

    ''通常可用于打印pdf文件，來減少打印日期等無關內容
    Private Function MergeSplitPdf(ByRef MergePdf As Aspose.Pdf.Document, ByRef PdfPage As Aspose.Pdf.Page, ByVal SplitCount As Integer, ByVal OriHeight As Integer) As String
        ' Cuts one page into SplitCount equal columns side by side and appends each piece to
        ' MergePdf.
        Dim offset1, offset2, width1, height1 As Integer
        width1 = PdfPage.PageInfo.Width
        height1 = PdfPage.PageInfo.Height
        width1 = width1 / SplitCount
        ' The height is divided only when the page still has its original height, so a page
        ' already cut into bands keeps its band height.
        If height1 = OriHeight Then height1 = height1 / SplitCount
        For k = 0 To SplitCount - 1
            Dim rect1 = New Aspose.Pdf.Rectangle(offset1, offset2, offset1 + width1, offset2 + height1, True)
            Dim newDoc As Aspose.Pdf.Document = New Aspose.Pdf.Document()
            newDoc.Pages.Add(PdfPage)
            newDoc.Pages(1).CropBox = rect1

            ' Each piece is copied through its own one-page document so that each piece keeps its
            ' own crop box.
            MergePdf.Pages.Add(newDoc.Pages(1))

            offset1 += width1  ''列裁剪
        Next
    End Function

End Class
