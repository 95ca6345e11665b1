' Runs the batch page operation chosen in CmbPageHandle over every PDF listed in PageGrid: export
' to images, extract or delete pages, split, insert, replace, copy or rotate. The handler
' validates inputs first, then loads and trims a shared source document for insert and replace. It
' then walks the grid rows, building each row's source path and output folder before dispatching
' on the operation index. Split, insert, replace, copy and image export go to helpers on the form,
' while extract, delete and rotate are done inline with Aspose.Pdf Document objects. Progress and
' per-row status go to PrintProgressBar and column 8 of the grid, GetPrintingInfos.Abort is polled
' after each DoEvents, and unvalidated users get less work done; afterwards extracted pages may be
' saved as one merged file and the output folder can be opened.
Imports Aspose
Imports System.Drawing.Printing
Imports System.Drawing
Imports Aspose.Pdf
Imports System.IO
Imports System.Printing
Imports System.Management
Imports System.Net.NetworkInformation
Imports QuaveLin.通用
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub CmdPagesHandle_Click(sender As Object, e As EventArgs) Handles CmdPagesHandle.Click
        ' Clears any earlier cancel request so this run is not stopped at once; the flag is polled
        ' after each Application.DoEvents below.
        GetPrintingInfos.Abort = False
        ' The current enabled state of ChSaveAs is kept so it can be restored at the very end,
        ' after SetControlsState has changed the controls.
        Dim SaveasChangeCount As Boolean = ChSaveAs.Enabled

        If PageGrid.Rows.Count = 0 Then
            MsgBox("请先添加待处理的Pdf文档入列表！", MsgBoxStyle.Critical, "消息")

            MenuFiles.Select() '焦点加上再显示
            Return
        End If

        ' Saving elsewhere needs an existing output directory; Dir returns an empty string when
        ' the folder is absent, and the directory picker is opened instead of running.
        If ChSaveAs.Checked = True AndAlso Dir(TOutputDir.Text, FileAttribute.Directory) = "" Then
            MsgBox("请指定输出保存目录！", MsgBoxStyle.Critical, "消息")
            MenuSubOutputDir_Click(sender, e)

            Return
        End If

        ' Insert (4) and replace (5) both take pages from a second PDF, so that file must exist
        ' before any row is touched.
        If CmbPageHandle.SelectedIndex = 5 Or CmbPageHandle.SelectedIndex = 4 Then
            If Dir(LScrPdfFrom.Text, FileAttribute.Normal) = "" Then
                If CmbPageHandle.SelectedIndex = 4 Then
                    MsgBox("请指定待插入的源Pdf文档！", MsgBoxStyle.Critical, "消息")
                Else
                    MsgBox("请指定待替换的源Pdf文档！", MsgBoxStyle.Critical, "消息")
                End If

                LScrPdfFrom_DoubleClick(sender, e)

                Return
            End If
        End If

        If CmbPageHandle.SelectedIndex = 6 Then '复制 
            '将选择文档内复制页的文本格式转换为合法 
            If CmbPageCopy.SelectedIndex = 1 Then
                ' The special copy mode needs exactly four "+"-separated numbers, so the upper
                ' bound of the split array must be 3.
                Dim HD() As String = TPdfToImagesRange.Text.Trim.Split(New String() {"+"}, StringSplitOptions.None)
                Dim HDNO As Integer = HD.GetUpperBound(0)

                If HDNO <> 3 Then
                    MsgBox("文档内特殊页面复制参数格式非法！", MsgBoxStyle.Critical, "消息")
                    TPdfToImagesRange.Text = "2+3+5+8"
                    TPdfToImagesRange.SelectAll()
                    TPdfToImagesRange.Focus()

                    Return
                End If

                Dim ThNum As String = ""

                ' Each part is normalised through Val, which keeps leading digits and drops the
                ' rest; for example " 2a+3+ 5+8" becomes "2+3+5+8" and is written back to the text
                ' box.
                For dd = 0 To 3
                    ThNum = ThNum & Val(HD(dd)) & "+"
                Next

                ThNum = ThNum.Substring(0, ThNum.Length - 1)
                TPdfToImagesRange.Text = (ThNum)
            End If
        End If

        ' Unvalidated users are warned here; IsValidated is checked later to cut the work short
        ' per file.
        VIPLogin(IsValidated, "您尚未会员登录，将只处理每份Pdf中的部分页面即提前终止处理。")
        ' Controls are put into the busy state until SetControlsState(False) at the end.
        SetControlsState(True)

        Dim DstFilePath As String = ""
        Dim Ri As Integer
        Dim Tmppath, PdfPath As String
        Dim MyPDF As Document
        Dim PagesCount As Integer
        Dim RBarr() As String
        Dim rglimit As Integer
        Dim i, pagin As Integer
        Dim HasPages() As String
        Dim j As Integer

        Dim PdfpagePath As String = TPdfToImagesRange.Text.Trim
        Dim Argument_B As String = TPdfToImagesRange.Text

        ' When both audio options are on and the executable is absent, it is created by copying
        ' the dll; any copy error is ignored.
        If ChDrawAudios.Checked = True And ChMergeAfter.Checked = True And Dir(AppPath & "\CutMedia32.exe", FileAttribute.Normal) = "" Then
            On Error Resume Next
            FileCopy(AppPath & "\CutMedia32.dll", AppPath & "\CutMedia32.exe")
        End If

        Dim pdfAllToOne As Document = Nothing

        ' A merge target is created only when there are at least two rows; with one row the
        ' extracted pages are saved to their own file instead.
        If ChDrawAllToOne.Checked = True And PageGrid.Rows.Count > 1 Then
            pdfAllToOne = New Document
        End If

        Dim SrcPdfPath As Document = Nothing

        ' The source for insert or replace is opened and decrypted once and then shared by every
        ' row, so its page trimming happens only here.
        If CmbPageHandle.SelectedIndex = 4 Or CmbPageHandle.SelectedIndex = 5 Then
            SrcPdfPath = New Document(LScrPdfFrom.Text)
            SrcPdfPath.Decrypt()
            PagesCount = SrcPdfPath.Pages.Count

            Dim SrcPdfPathStart As Integer = CInt(NPdfInsertStart.Value)
            Dim SrcPdfPathEnd As Integer = CInt(NPdfInsertEnd.Value)
            Dim SrcPdfPathCount As Integer = PagesCount

            ' A value of 0 in either numeric box stands for the last page, and a reversed range is
            ' swapped. Example: a 10-page source with start 0 and end 3 becomes 10 and 3, then 3
            ' to 10, and pages 1 and 2 are deleted.
            If SrcPdfPathStart = 0 Then SrcPdfPathStart = SrcPdfPathCount
            If SrcPdfPathEnd = 0 Then SrcPdfPathEnd = SrcPdfPathCount

            If SrcPdfPathStart > SrcPdfPathEnd Then
                Dim tmp As Integer = SrcPdfPathStart
                SrcPdfPathStart = SrcPdfPathEnd
                SrcPdfPathEnd = tmp
            End If

            ' Nothing is deleted when the range already covers the whole source.
            If Not (SrcPdfPathStart = 1 And SrcPdfPathEnd = SrcPdfPathCount) Then
                Dim srcPdfPage As Integer = SrcPdfPathCount

                ' Pages outside the chosen range are deleted from the last page down, so deleting one
                ' never renumbers the pages still to be visited.
                For srcPage = srcPdfPage To 1 Step -1
                    If srcPage < SrcPdfPathStart Or srcPage > SrcPdfPathEnd Then
                        On Error Resume Next
                        SrcPdfPath.Pages.Delete(srcPage)
                    End If
                Next
            End If
        End If

        For i = 0 To PageGrid.Rows.Count - 1
            Ri = 0
            ' Progress is the share of rows started, e.g. the second of four rows gives 50.
            PrintProgressBar.Value = (i + 1) / PageGrid.Rows.Count * 100
            ' Once executed, On Error Resume Next stays in effect for the rest of the procedure,
            ' so later failures are skipped silently; that is why opening a file is preceded by
            ' Err.Clear and followed by a check of Err.Number. For the first row, Rows(-1) raises
            ' an error that is skipped here.
            On Error Resume Next
            PageGrid.Rows(i - 1).Selected = False
            PageGrid.Rows(i).Selected = True

            PageGrid.FirstDisplayedScrollingRowIndex = i

            Application.DoEvents()
            If GetPrintingInfos.Abort = True Then Exit For

            ' The source path is built from column 3 (folder), column 1 (name) and column 2
            ' (extension).
            PdfPath = PageGrid.Rows(i).Cells(3).Value & "/" & PageGrid.Rows(i).Cells(1).Value & "." & PageGrid.Rows(i).Cells(2).Value '源文件

            ' Extract and delete (1, 2) and long-image export write straight into the output
            ' directory; every other operation gets a subfolder named after the file, under the
            ' output directory when saving elsewhere or next to the source otherwise.
            If Not CmbPageHandle.SelectedIndex = 1 And Not CmbPageHandle.SelectedIndex = 2 Then
                If CmbPageHandle.SelectedIndex = 0 And ChToLongImage.Checked = True Then
                    Tmppath = TOutputDir.Text
                Else
                    If ChSaveAs.Checked = True Then
                        Tmppath = TOutputDir.Text & "/" & PageGrid.Rows(i).Cells(1).Value

                    Else
                        Tmppath = PageGrid.Rows(i).Cells(3).Value & "/" & PageGrid.Rows(i).Cells(1).Value

                    End If
                End If
            Else
                Tmppath = TOutputDir.Text
            End If

            ' Insert, replace and copy write into a plain folder without a per-file subfolder, so
            ' no directory is created for them; the others create their folder unless they are
            ' extract or delete.
            If CmbPageHandle.SelectedIndex = 4 Or CmbPageHandle.SelectedIndex = 5 Or CmbPageHandle.SelectedIndex = 6 Then
                If ChSaveAs.Checked = True Then
                    Tmppath = TOutputDir.Text
                Else
                    Tmppath = PageGrid.Rows(i).Cells(3).Value
                End If
            Else
                If Not CmbPageHandle.SelectedIndex = 1 And Not CmbPageHandle.SelectedIndex = 2 Then
                    On Error Resume Next
                    Directory.CreateDirectory(Tmppath)

                End If
            End If

            Select Case CmbPageHandle.SelectedIndex
                Case 0 '将每个 Pdf 文档转为图像
                    ' Image export is fully handled by ExportPdfAsImages, given DPI, quality, the
                    ' extension from the type combo and whether all pages are exported.
                    ExportPdfAsImages(PdfPath, Tmppath, i, PdfpagePath, CInt(NPdfToImageDPI.Value), CInt(NQuality.Value), "." & CmbPdfToImageType.Text, ChPdfToImagesAll.Checked)


                Case 1, 2 '抽取或删除 Pdf 文档的指定页
                    Dim tmpMypdf As Document

                    ' tmpMypdf collects extracted pages; it is also created for delete, where it
                    ' stays empty.
                    tmpMypdf = New Document
                    Err.Clear()
                    MyPDF = New Document(PdfPath)
                    ' A file that cannot be opened records the error text in its status cell and
                    ' the loop moves to the next row.
                    If Err.Number <> 0 Then PageGrid.Rows(i).Cells(8).Value = Err.Description : Continue For
                    MyPDF.Decrypt()
                    pagin = MyPDF.Pages.Count
                    ' Column 4 shows the page count of each processed file.
                    PageGrid.Rows(i).Cells(4).Value = pagin

                    ' The first-page (1) and last-page (2) choices replace the range text with "1"
                    ' or "0" before GetPageRanges is called; each returned element is later split
                    ' on "-" into a from and a to page.
                    Select Case CmbSplitPdf.SelectedIndex
                        Case 1
                            Argument_B = 1
                        Case 2
                            Argument_B = 0
                    End Select

                    ' Split choice 5 selects pages by blankness rather than by range, so no ranges
                    ' are computed for it.
                    If (CmbPageHandle.SelectedIndex = 2 Or CmbPageHandle.SelectedIndex = 1) And CmbSplitPdf.SelectedIndex = 5 Then
                        Argument_B = "1-0"
                    Else
                        RBarr = GetPageRanges(Argument_B, pagin)
                        rglimit = RBarr.GetUpperBound(0)
                    End If

                    Dim matchPage As Boolean

                    ' And binds tighter than Or, so this branch runs for delete with any split
                    ' choice and for extract only with choice 5; in the latter case every blank
                    ' page is deleted below.
                    If CmbPageHandle.SelectedIndex = 2 Or CmbPageHandle.SelectedIndex = 1 And CmbSplitPdf.SelectedIndex = 5 Then
                        '逆向遍历（反向）
                        For j = pagin To 1 Step -1
                            If CmbPageHandle.SelectedIndex = 2 Then
                                ' The last two items of CmbSplitPdf filter by orientation: the
                                ' second-to-last matches landscape pages (width greater than
                                ' height), the last one portrait pages.
                                If CmbSplitPdf.SelectedIndex >= CmbSplitPdf.Items.Count - 2 Then 'Post,Pre
                                    matchPage = False

                                    If MyPDF.Pages(j).PageInfo.Width > MyPDF.Pages(j).PageInfo.Height And CmbSplitPdf.SelectedIndex = CmbSplitPdf.Items.Count - 2 Then 'Post
                                        matchPage = True
                                    ElseIf MyPDF.Pages(j).PageInfo.Width < MyPDF.Pages(j).PageInfo.Height And CmbSplitPdf.SelectedIndex = CmbSplitPdf.Items.Count - 1 Then 'Pre
                                        matchPage = True
                                    End If
                                Else
                                    ' Choices 0 to 4 use the range list; choice 5 and any other
                                    ' item before the last two fall back to blank-page detection.
                                    If CmbSplitPdf.SelectedIndex < 5 Then '在范围中
                                        For new1 = 0 To rglimit
                                            matchPage = False

                                            If CmbSplitPdf.SelectedIndex = 0 Then
                                                HasPages = RBarr(new1).Split("-") '第1个－页 到 最后一个－页

                                                ' A range such as "3-7" matches pages 3 through 7
                                                ' inclusive; the first matching range ends the
                                                ' search.
                                                If Val(HasPages(0)) <= j And j <= Val(HasPages(1)) Then 'OK，抽取数组到匹配的 PDF Page
                                                    matchPage = True

                                                    Exit For
                                                End If
                                            ElseIf CmbSplitPdf.SelectedIndex = 1 Then '首页
                                                If j = 1 Then 'OK，抽取数组到匹配的 PDF Page
                                                    matchPage = True

                                                    Exit For
                                                End If
                                            ElseIf CmbSplitPdf.SelectedIndex = 2 Then '末页
                                                ' For the last-page choice j is forced to the last
                                                ' page, and the delete below ends the loop right
                                                ' away, so exactly one page is removed.
                                                j = pagin
                                                matchPage = True

                                                Exit For
                                            ElseIf CmbSplitPdf.SelectedIndex = 3 Then '单数页（分组的第一个）
                                                ' Odd page numbers match, e.g. 1, 3, 5.
                                                If j Mod 2 = 1 Then
                                                    matchPage = True

                                                    Exit For
                                                End If
                                            ElseIf CmbSplitPdf.SelectedIndex = 4 Then '偶数页（分组的第二个）
                                                If j Mod 2 = 0 Then
                                                    matchPage = True

                                                    Exit For
                                                End If
                                            End If
                                        Next
                                    Else
                                        ' Blankness is tested with Aspose's IsBlank, called with
                                        ' 0.01.
                                        matchPage = MyPDF.Pages(j).IsBlank(0.01)
                                    End If
                                End If
                            Else
                                matchPage = MyPDF.Pages(j).IsBlank(0.01)
                            End If

                            If matchPage = True Then
                                On Error Resume Next
                                MyPDF.Pages.Delete(j)
                                Ri += 1 '已删除的页

                                If CmbSplitPdf.SelectedIndex = 2 Then
                                    PageGrid.Rows(i).Cells(8).Value = "已删除：" & Ri & "；" & j & "→1"

                                    Exit For
                                ElseIf Not IsValidated And Ri > 5 Or GetPrintingInfos.Abort Then
                                    Exit For
                                End If
                            End If

                            ' The status shows how many pages were deleted and which page number
                            ' the descending walk has reached.
                            PageGrid.Rows(i).Cells(8).Value = "已删除：" & Ri & "；" & j & "→1"
                            Application.DoEvents()
                        Next

                        ' Error 61 is the Visual Basic disk-full error; the user may retry after
                        ' freeing space, with the first character of the path naming the drive, or
                        ' cancel. Any other error ends the loop without a prompt.
                        Do
                            On Error Resume Next
                            MyPDF.Save(Tmppath & "/" & PageGrid.Rows(i).Cells(1).Value & ".pdf")

                            If Err.Number = 61 And GetPrintingInfos.Abort = False Then
                                ResultCode = MsgBox(Tmppath.Substring(0, 1) & "磁盘空间不足，请释放磁盘空间之后重试保存！", MsgBoxStyle.Critical + MsgBoxStyle.RetryCancel, "消息")

                                If ResultCode = MsgBoxResult.Cancel Then Exit Do
                            End If
                        Loop While Err.Number = 61 And GetPrintingInfos.Abort = False

                        MyPDF.Dispose()
                        MyPDF = Nothing

                    Else '提取页操作
                        '抽取指定页
                        For j = 1 To pagin '正向遍历（正向）
                            For new1 = 0 To rglimit
                                matchPage = False

                                If CmbSplitPdf.SelectedIndex = 0 Then
                                    HasPages = RBarr(new1).Split("-") '第1个－页 到 最后一个－页

                                    If Val(HasPages(0)) <= j And j <= Val(HasPages(1)) Then 'OK，抽取数组到匹配的 PDF Page
                                        matchPage = True

                                        Exit For
                                    End If
                                ElseIf CmbSplitPdf.SelectedIndex = 1 Then '首页
                                    If j = 1 Then 'OK，抽取数组到匹配的 PDF Page
                                        matchPage = True

                                        Exit For
                                    End If
                                ElseIf CmbSplitPdf.SelectedIndex = 2 Then '末页
                                    ' Setting j to the last page also makes this the final pass of
                                    ' the outer loop, so only the last page is taken.
                                    j = pagin
                                    matchPage = True

                                    Exit For
                                ElseIf CmbSplitPdf.SelectedIndex = 3 Then '单数页（分组的第一个）
                                    If j Mod 2 = 1 Then
                                        matchPage = True

                                        Exit For
                                    End If
                                ElseIf CmbSplitPdf.SelectedIndex = 4 Then '偶数页（分组的第二个）
                                    If j Mod 2 = 0 Then
                                        matchPage = True

                                        Exit For
                                    End If
                                End If
                            Next

                            If matchPage = True Then
                                tmpMypdf.Pages.Add(MyPDF.Pages(j))
                                Ri += 1 '已提取的页

                                ' An unvalidated user gets at most six extracted pages per file.
                                If Not IsValidated And Ri > 5 Or GetPrintingInfos.Abort Then Exit For
                            End If

                            PageGrid.Rows(i).Cells(8).Value = "已提取：" & Ri & "；" & j & "/" & pagin
                            Application.DoEvents()
                        Next

                        ' Each file gets its own result unless several rows are being merged, in
                        ' which case its extracted pages are appended to pdfAllToOne and saved
                        ' after the loop.
                        If ChDrawAllToOne.Checked = False Or PageGrid.Rows.Count = 1 Then
                            Do
                                On Error Resume Next
                                tmpMypdf.Save(Tmppath & "/" & PageGrid.Rows(i).Cells(1).Value & ".pdf")

                                If Err.Number = 61 And GetPrintingInfos.Abort = False Then

                                    ResultCode = MsgBox(Tmppath.Substring(0, 1) & "磁盘空间不足，请释放磁盘空间之后重试保存！", MsgBoxStyle.Critical + MsgBoxStyle.RetryCancel, "消息")

                                    If ResultCode = MsgBoxResult.Cancel Then Exit Do
                                End If
                            Loop While Err.Number = 61 And GetPrintingInfos.Abort = False
                        Else
                            pdfAllToOne.Pages.Add(tmpMypdf.Pages)
                        End If

                        tmpMypdf.Dispose()
                        tmpMypdf = Nothing
                    End If


                Case 3 '批量拆分页
                    ' Split, insert, replace and copy are done per file by helpers that receive
                    ' the row index for status updates and the range text.
                    SplitPdfs(PdfPath, Tmppath, i, PdfpagePath)


                Case 4 '插入 Pdf Pages
                    ' With the date option checked, an auto-updating date field is placed at the
                    ' given X, Y and size instead of inserting pages.
                    If ChInsertUpdateDatetime.Checked = True Then
                        AddAutoUpdateDTField(PdfPath, TPdfToImagesRange.Text, Tmppath, CInt(NInsertX.Value), CInt(NInsertY.Value), CInt(NInsertSize.Value), ChPdfToImagesAll.Checked)

                    Else
                        ' Every row receives the same trimmed source document prepared before the
                        ' loop.
                        InsertPdfToPdfs(PdfPath, SrcPdfPath, Tmppath, i, PdfpagePath)

                    End If

                Case 5 '替换 Pdf Pages
                    ReplacPdfPages(PdfPath, SrcPdfPath, Tmppath, i, PdfpagePath)


                Case 6 '复制 Pdf Pages
                    PdfPagesCopy(PdfPath, Tmppath, i, PdfpagePath)


                Case 7 '旋转 Pdf Pages
                    Err.Clear()
                    MyPDF = New Document(PdfPath)
                    If Err.Number <> 0 Then PageGrid.Rows(i).Cells(8).Value = Err.Description : Continue For

                    Dim MyPDFTmp As New Document '创建空白 PDF 文档 MyPDFTmp

                    pagin = MyPDF.Pages.Count
                    PageGrid.Rows(i).Cells(4).Value = pagin

                    Dim tgf As Boolean

                    For j = 1 To pagin
                        ' Arbitrary angles cannot be set through the page Rotate property, so each
                        ' page is rasterised, rotated as a picture and converted back to a
                        ' one-page PDF.
                        If ChRotateAnyAngle.Checked = True Then
                            tgf = False
                            Dim stream As New MemoryStream

                            ' The JPEG is rendered at 1.5 times the page width and height in
                            ' points, 300 DPI and quality 90; e.g. a 595 by 842 page gives about
                            ' 892 by 1263 pixels.
                            Dim aDevice As New Aspose.Pdf.Devices.JpegDevice(MyPDF.Pages(j).PageInfo.Width * 1.5, MyPDF.Pages(j).PageInfo.Height * 1.5, New Aspose.Pdf.Devices.Resolution(300), 90)

                            aDevice.Process(MyPDF.Pages(j), stream)
                            Dim jpgimg As System.Drawing.Image = System.Drawing.Image.FromStream(stream)

                            ' The same selection rules as the preset rotations decide whether this
                            ' page is turned: all pages for 0 and 1, landscape for 2 and 3,
                            ' portrait for 4 and 5, even pages for 6 and 7, odd pages for 8 and 9;
                            ' the angle always comes from NPdfPageRotate.
                            Select Case CmbPdfPageRotate.SelectedIndex
                                Case 0
                                    tgf = True
                                Case 1
                                    tgf = True
                                Case 2
                                    If MyPDF.Pages(j).PageInfo.Width > MyPDF.Pages(j).PageInfo.Height Then
                                        tgf = True
                                    End If
                                Case 3
                                    If MyPDF.Pages(j).PageInfo.Width > MyPDF.Pages(j).PageInfo.Height Then
                                        tgf = True
                                    End If
                                Case 4
                                    If MyPDF.Pages(j).PageInfo.Width < MyPDF.Pages(j).PageInfo.Height Then
                                        tgf = True
                                    End If
                                Case 5
                                    If MyPDF.Pages(j).PageInfo.Width < MyPDF.Pages(j).PageInfo.Height Then
                                        tgf = True
                                    End If
                                Case 6, 7
                                    If j Mod 2 = 0 Then
                                        If CmbPdfPageRotate.SelectedIndex = 6 Then
                                            tgf = True
                                        Else
                                            tgf = True
                                        End If
                                    End If
                                Case 8, 9
                                    If j Mod 2 = 1 Then
                                        If CmbPdfPageRotate.SelectedIndex = 6 Then
                                            tgf = True
                                        Else
                                            tgf = True
                                        End If
                                    End If
                            End Select

                            If tgf = True Then

                                jpgimg = DrawRatateRect(jpgimg, NPdfPageRotate.Value)
                            End If

                            ' Tmp.png and Tmp.pdf in the application folder are overwritten for
                            ' every page, so each page must be converted and appended before the
                            ' next one is rendered.
                            jpgimg.Save(AppPath & "/Tmp.png", System.Drawing.Imaging.ImageFormat.Png)
                            jpgimg.Dispose()
                            jpgimg = Nothing

                            ConvertImgToPdf(AppPath & "/Tmp.png",
                                            AppPath & "/Tmp.pdf"
                                           )

                            Dim yy As New Document(AppPath & "/Tmp.pdf")
                            ' Every page is appended, rotated or not, so the result keeps the full
                            ' page order up to where processing stopped.
                            MyPDFTmp.Pages.Add(yy.Pages)
                            yy.Dispose()
                            yy = Nothing
                        Else
                            ' Preset rotations only change each page's Rotate value: on270 for the
                            ' left choices and on90 for the right ones, filtered by orientation (2
                            ' to 5) or by even (6, 7) and odd (8, 9) page numbers.
                            Select Case CmbPdfPageRotate.SelectedIndex
                                Case 0 '左
                                    MyPDF.Pages(j).Rotate = Aspose.Pdf.Rotation.on270
                                Case 1 '右
                                    MyPDF.Pages(j).Rotate = Aspose.Pdf.Rotation.on90
                                Case 2 '横左
                                    If MyPDF.Pages(j).PageInfo.Width > MyPDF.Pages(j).PageInfo.Height Then
                                        MyPDF.Pages(j).Rotate = Aspose.Pdf.Rotation.on270
                                    End If
                                Case 3 '横右
                                    If MyPDF.Pages(j).PageInfo.Width > MyPDF.Pages(j).PageInfo.Height Then
                                        MyPDF.Pages(j).Rotate = Aspose.Pdf.Rotation.on90
                                    End If
                                Case 4 '竖左
                                    If MyPDF.Pages(j).PageInfo.Width < MyPDF.Pages(j).PageInfo.Height Then
                                        MyPDF.Pages(j).Rotate = Aspose.Pdf.Rotation.on270
                                    End If
                                Case 5 '竖右
                                    If MyPDF.Pages(j).PageInfo.Width < MyPDF.Pages(j).PageInfo.Height Then
                                        MyPDF.Pages(j).Rotate = Aspose.Pdf.Rotation.on90
                                    End If
                                Case 6, 7 '隔左
                                    If j Mod 2 = 0 Then
                                        If CmbPdfPageRotate.SelectedIndex = 6 Then
                                            MyPDF.Pages(j).Rotate = Aspose.Pdf.Rotation.on270
                                        Else
                                            MyPDF.Pages(j).Rotate = Aspose.Pdf.Rotation.on90
                                        End If
                                    End If
                                Case 8, 9 '隔右 奇数个页面
                                    If j Mod 2 = 1 Then
                                        If CmbPdfPageRotate.SelectedIndex = 8 Then
                                            MyPDF.Pages(j).Rotate = Aspose.Pdf.Rotation.on270
                                        Else
                                            MyPDF.Pages(j).Rotate = Aspose.Pdf.Rotation.on90
                                        End If
                                    End If
                            End Select
                        End If

                        PageGrid.Rows(i).Cells(8).Value = "旋转中..." & j & "/" & pagin

                        ' Unvalidated users stop once more than half the pages are done, e.g.
                        ' after page 6 of 10. In preset mode the saved file still holds all pages,
                        ' with later ones left unrotated; in any-angle mode it holds only the
                        ' pages processed.
                        If Not IsValidated And j > (pagin / 2) Or GetPrintingInfos.Abort Then Exit For

                        Application.DoEvents()
                    Next

                    Do
                        ' The any-angle path saves the rebuilt image document, the preset path
                        ' saves the edited original; both use the same disk-full retry as above.
                        If ChRotateAnyAngle.Checked = True Then
                            On Error Resume Next
                            MyPDFTmp.Save(Tmppath & "/" & PageGrid.Rows(i).Cells(1).Value & ".pdf")
                        Else
                            '预设旋转角度
                            On Error Resume Next
                            MyPDF.Save(Tmppath & "/" & PageGrid.Rows(i).Cells(1).Value & ".pdf")
                        End If

                        If Err.Number = 61 And GetPrintingInfos.Abort = False Then
                            ResultCode = MsgBox(Tmppath.Substring(0, 1) & "磁盘空间不足，请释放磁盘空间之后重试保存！", MsgBoxStyle.Critical + MsgBoxStyle.RetryCancel, "消息")

                            If ResultCode = MsgBoxResult.Cancel Then Exit Do
                        End If
                    Loop While Err.Number = 61 And GetPrintingInfos.Abort = False

                    PageGrid.Rows(i).Cells(8).Value = "Ok"
            End Select

            Application.DoEvents()
        Next

        SrcPdfPath.Dispose()
        SrcPdfPath = Nothing

        If ChDrawAllToOne.Checked = True And PageGrid.Rows.Count > 1 Then
            ' The merged file name carries the current date and time without zero padding, with
            ' full-width colons because the ASCII colon is not allowed in Windows file names.
            DstFilePath = TOutputDir.Text & "/我的提取" & Now.Year & "-" & Now.Month & "-" & Now.Day & " " & Now.Hour & "：" & Now.Minute & "：" & Now.Second & "(抽取).pdf"
            Do
                On Error Resume Next
                pdfAllToOne.Save(DstFilePath)

                If Err.Number = 61 And GetPrintingInfos.Abort = False Then
                    ResultCode = MsgBox(DstFilePath.Substring(0, 1) & "磁盘空间不足，请释放磁盘空间之后重试保存！", MsgBoxStyle.Critical + MsgBoxStyle.RetryCancel, "消息")

                    If ResultCode = MsgBoxResult.Cancel Then Exit Do
                End If
            Loop While Err.Number = 61 And GetPrintingInfos.Abort = False
        End If

        ' Without save-elsewhere, the folder offered is the current row's subfolder next to its
        ' source file.
        If ChSaveAs.Checked = False Then
            ResultCode = MsgBox("Pdf文件页面处理完毕！" & vbCrLf & "要打开输出目录吗？", MsgBoxStyle.Information + MsgBoxStyle.YesNo, "消息")

            If ResultCode = vbYes Then
                OpenFolder(PageGrid.CurrentRow.Cells(3).Value & "/" & PageGrid.CurrentRow.Cells(1).Value)
            End If
        Else
            ResultCode = MsgBox("Pdf文件页面处理完毕！" & vbCrLf & "要打开输出目录吗？", MsgBoxStyle.Information + MsgBoxStyle.YesNo, "消息")

            If ResultCode = vbYes Then
                ' For a single file the output is located precisely: image export without long
                ' image opens its subfolder, while other operations open the output directory and
                ' point Explorer at the produced file.
                If PageGrid.Rows.Count = 1 Then '只有一个文件
                    If CmbPageHandle.SelectedIndex = 0 And ChToLongImage.Checked = False Then
                        OpenFolder(TOutputDir.Text & "/" & PageGrid.Rows(0).Cells(1).Value)
                    Else
                        OpenFolder(TOutputDir.Text, True, True)

                        If CmbPageHandle.SelectedIndex = 0 And ChToLongImage.Checked = True Then
                            Shell("explorer.exe /select,""" & TOutputDir.Text & "/" & PageGrid.Rows(0).Cells(1).Value & "." & CmbPdfToImageType.Text & """", vbNormalFocus)
                        ElseIf CmbPageHandle.SelectedIndex = 1 Then
                            Shell("explorer.exe /select,""" & TOutputDir.Text & "/" & PageGrid.Rows(0).Cells(1).Value & ".pdf""", vbNormalFocus)
                        ElseIf CmbPageHandle.SelectedIndex = 3 Then '批量拆分页
                            ' Split choices 7 and above produce a PDF named after the source,
                            ' which is passed to Explorer; the other split choices produce a
                            ' subfolder, which is opened.
                            If CmbSplitPdf.SelectedIndex >= 7 Then '按“插入书签”拆分或是“自增页码重命名文件”拆分
                                OpenFolder(TOutputDir.Text, True, True)
                                Shell("explorer.exe """ & TOutputDir.Text & "/" & PageGrid.Rows(0).Cells(1).Value & ".pdf""", vbNormalFocus)
                            Else
                                OpenFolder(TOutputDir.Text & "/" & PageGrid.Rows(0).Cells(1).Value, True, True)
                                Shell("explorer.exe """ & TOutputDir.Text & "/" & PageGrid.Rows(0).Cells(1).Value & """", vbNormalFocus)

                            End If
                        Else
                            Shell("explorer.exe /select,""" & TOutputDir.Text & "/" & PageGrid.Rows(0).Cells(1).Value & ".pdf""", vbNormalFocus)
                        End If
                    End If
                Else
                    ' With several files only the output directory is opened.
                    OpenFolder(TOutputDir.Text)
                End If
            End If
        End If

        ' The grid, progress bar and controls are returned to their idle state, and ChSaveAs gets
        ' back the enabled state saved at the start.
        PageGrid.Rows(PageGrid.Rows.Count - 1).Selected = False
        PageGrid.Rows(0).Selected = True
        PageGrid.FirstDisplayedScrollingRowIndex = 0
        PrintProgressBar.Value = 0
        SetControlsState(False)

        ChSaveAs.Enabled = SaveasChangeCount
    End Sub

End Class
