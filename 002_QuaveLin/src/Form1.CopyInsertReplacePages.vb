Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' PostMessage from user32 under a local name; it queues a message for a window and returns
    ''' without waiting for it to be handled.
    ''' </summary>
    Private Declare Auto Function PostWindowMessage Lib "user32.dll" Alias "PostMessage" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean

    ''' <summary>
    ''' Size of the axis-aligned box around a Width×Height rectangle turned by Angle degrees, always
    ''' placed at 0,0. For 100×50 at 90°, cos≈0 and sin=1 give w=50 and h=100; at 45° both sides
    ''' come to about 106.07, stored as 106.
    ''' </summary>
    Private Function GetRotateRect(ByVal Width As Integer, ByVal Height As Integer, ByVal Angle As Single) As Rectangle
        Dim angl = Angle * Math.PI / 180.0
        Dim cosa As Double = Math.Cos(angl)
        Dim sina As Double = Math.Sin(angl)
        ' Taking the larger of two corner spans keeps the width correct in every quadrant, where
        ' cos or sin may be negative.
        Dim w As Integer = Math.Max(Math.Abs(Width * cosa - Height * sina), Math.Abs(Width * cosa + Height * sina))
        Dim h As Integer = Math.Max(Math.Abs(Width * sina - Height * cosa), Math.Abs(Width * sina + Height * cosa))
        Return New Rectangle(0, 0, w, h)
    End Function

    ''' <summary>
    ''' Returns a new bitmap, sized by GetRotateRect and filled white, with Bmp drawn rotated by
    ''' Angle about the canvas centre. Bmp is not disposed here, and the caller must dispose the
    ''' returned bitmap.
    ''' </summary>
    Private Function DrawRatateRect(ByVal Bmp As Bitmap, ByVal Angle As Single) As Bitmap
        Dim w = Bmp.Width
        Dim h = Bmp.Height

        Dim rect As Rectangle = GetRotateRect(w, h, Angle)
        Dim newW As Integer = rect.Width
        Dim newH As Integer = rect.Height

        Dim bitmap = New Bitmap(newW, newH)
        Dim g = Graphics.FromImage(bitmap)
        g.Clear(Color.White)
        ' The / operator gives a Double, and it is rounded to whole pixels when the Point is
        ' built.
        Dim pcenter = New Point(newW / 2, newH / 2)

        ' Offset that centres the unrotated image on the larger canvas; for 100×50 at 90° the
        ' canvas is 50×100 and p is (-25, 25).
        Dim p = New Point((newW - w) / 2, (newH - h) / 2)

        ' Translate to the centre, rotate, then translate back: the three steps together turn the
        ' drawing about the canvas centre, and dropping the last one would draw everything shifted
        ' by pcenter.
        g.TranslateTransform(pcenter.X, pcenter.Y)
        g.RotateTransform(Angle)

        g.TranslateTransform(-pcenter.X, -pcenter.Y)
        Dim sbrh As New SolidBrush(Color.White)
        g.FillRectangle(sbrh, New RectangleF(0, 0, rect.Width, rect.Height))

        ' Drawn at its own size, so the image is turned but never scaled.
        g.DrawImage(Bmp, New Rectangle(p, New Size(w, h)))
        g.ResetTransform()
        g.Save()
        sbrh.Dispose()
        g.Dispose()
        Return bitmap
    End Function

    ''' <summary>
    ''' Duplicates pages of PdfFile according to CmbPageCopy. Mode 0 doubles every page in place,
    ''' and mode 1 repeats a page range after a chosen page. The result is written to SavePath with
    ''' the source's base name, and row Pi of PageGrid shows the outcome.
    ''' </summary>
    Private Function PdfPagesCopy(ByVal PdfFile As String, ByVal SavePath As String, ByVal Pi As Integer, Optional ByVal PageRanges As String = "") As Integer
        Dim PdfN As String '文件名
        Dim PdfPageNum As Integer 'pdf文件页数
        PdfN = System.IO.Path.GetFileNameWithoutExtension(PdfFile)
        Dim pdf1 As New Aspose.Pdf.Document(PdfFile)
        pdf1.Decrypt()  '解密
        Dim I, U As Integer, Ptemp As String = "", Psplit() As String, TF As Boolean
        Dim RtSplit, NumN, P1, P2, P3, tmp, Uu As Integer '复印的分隔页 
        Dim PCopy As Integer
        ' And does not short-circuit here, so both sides are always evaluated.
        Dim Bl As Boolean = PageRanges <> "" And CmbPageCopy.SelectedIndex > 1
        PdfPageNum = pdf1.Pages.Count
        U = PdfPageNum
        PageGrid.Rows(Pi).Cells(4).Value = PdfPageNum
        NumN = Convert.ToInt32(NPdfSplitN.Value)
        If NumN > PdfPageNum Then NumN = PdfPageNum
        Application.DoEvents()
        If Bl Then
            If Not CmbPageCopy.SelectedIndex = 1 Then
                Psplit = GetPageRanges(PageRanges, PdfPageNum)  '获取页面范围
                RtSplit = Psplit.GetUpperBound(0)
            End If
        End If
        TF = False
        If CmbPageCopy.SelectedIndex = 0 Then
            For I = PdfPageNum To 1 Step -1
                pdf1.Pages.Insert(I, pdf1.Pages(I))
                PageGrid.Rows(Pi).Cells(8).Value = "页面复制中..." & CStr(I) & "→1"
                PCopy += 1
                If Not IsValidated And I < PdfPageNum / 2 Or GetPrintingInfos.Abort Then Exit For
                Application.DoEvents()
            Next
        ElseIf CmbPageCopy.SelectedIndex = 1 Then
            ' Mode 1 expects exactly four '+'-separated numbers: start page, end page, repeat
            ' count and the page after which the copies go. Any other count marks the row and sets
            ' Abort, so the save loop below makes only one attempt.
            Psplit = PageRanges.Split("+")
            RtSplit = Psplit.GetUpperBound(0)
            If Not RtSplit = 3 Then
                PageGrid.Rows(Pi).Cells(8).Value = "非法的页面复制参数！"
                GetPrintingInfos.Abort = True
            Else
                ' CInt raises on non-numeric text. The error handler is only enabled at the save
                ' loop, so such an error leaves this function.
                P1 = CInt(Psplit(0))
                P2 = CInt(Psplit(1))
                P3 = CInt(Psplit(2))
                tmp = CInt(Psplit(3))
                Dim Pdfcopy As New Aspose.Pdf.Document    '定义一个文件，用于复制页面
                ' A start or end of zero or less, or beyond the page count, means the last page. A
                ' reversed start and end are swapped.
                If P1 <= 0 Or P1 > PdfPageNum Then P1 = PdfPageNum    '页面范围开始页码
                If P2 <= 0 Or P2 > PdfPageNum Then P2 = PdfPageNum
                If P1 > P2 Then
                    Uu = P1
                    P1 = P2
                    P2 = Uu
                End If  '按页码交换，向下兼容
                ' A count of zero or less means one repeat per page of the file, and the count is
                ' capped at 10000.
                If P3 <= 0 Then
                    P3 = PdfPageNum    '复制次数
                Else
                    If P3 > 10000 Then P3 = 10000
                End If
                ' An insertion point of zero or less, or past the end, means the copies are
                ' appended.
                If tmp <= 0 Or tmp > PdfPageNum Then tmp = PdfPageNum
                ' The range is gathered once into Pdfcopy and then placed P3 times. For 2+3+2+1 on
                ' four pages the result is 1,2,3,2,3,2,3,4.
                For I = P1 To P2
                    Pdfcopy.Pages.Add(pdf1.Pages(I))
                Next
                For I = 1 To P3
                    If tmp = PdfPageNum Then
                        pdf1.Pages.Add(Pdfcopy.Pages)     '添加到尾部
                    Else
                        pdf1.Pages.Insert(tmp + 1, Pdfcopy.Pages)  '插入页面范围
                    End If
                    PCopy += 1
                    PageGrid.Rows(Pi).Cells(8).Value = "页面复制中..." & CStr(I) & "/" & CStr(P3)
                    If Not IsValidated And I < P3 / 2 Or GetPrintingInfos.Abort Then Exit For
                Next
            End If
        End If
        ' On Error Resume Next lets Save fail without an exception, so Err can be checked. Error
        ' 61 (disk full) shows a retry/cancel prompt, and the loop repeats only while that error
        ' persists and nothing has aborted.
        Do
            On Error Resume Next
            pdf1.Save(SavePath & "/" & PdfN & ".pdf")
            If Err.Number = 61 And GetPrintingInfos.Abort = False Then
                ' Substring(0, 1) takes the drive letter, so SavePath must not be empty. Cancel stops
                ' retrying.
                ResultCode = MsgBox(SavePath.Substring(0, 1) & "盘空间不足，请释放磁盘空间后重试保存！", vbRetryCancel, "消息")
                If ResultCode = vbCancel Then Exit Do
            End If
            Application.DoEvents()
        Loop Until Err.Number <> 61 Or GetPrintingInfos.Abort = True
        ' Err still holds the last save attempt's result, so any failure, including a cancelled
        ' disk-full prompt, is reported instead of the count.
        If Err.Number <> 0 Then
            PageGrid.Rows(Pi).Cells(8).Value = "保存失败：" & Err.Description
        Else
            PageGrid.Rows(Pi).Cells(8).Value = "Ok；共复制次数" & PCopy
        End If
        pdf1.Dispose()
    End Function

    ''' <summary>
    ''' Inserts all pages of SourcePdf into PdfFile once per target position chosen by CmbPdfInsert,
    ''' with SelectedIndex 0 using PageRanges. PCopy counts placements, not pages. SourcePdf is not
    ''' disposed here.
    ''' </summary>
    Private Function InsertPdfToPdfs(ByVal PdfFile As String, ByRef SourcePdf As Aspose.Pdf.Document, ByVal SavePath As String, ByVal Pi As Integer, Optional ByVal PageRanges As String = "") As Integer
        Dim PdfN As String '文件名
        Dim PdfPageNum As Integer 'pdf文件页数
        PdfN = System.IO.Path.GetFileNameWithoutExtension(PdfFile)
        Dim pdf1 As New Aspose.Pdf.Document(PdfFile)
        pdf1.Decrypt()  '解密
        Dim P, I, U As Integer, Ptemp As String = "", Psplit(), Tempsplit() As String, TF As Boolean
        Dim RtSplit, NumN, PCopy, SplitR As Integer '插入的分隔页 
        Dim Bl As Boolean = PageRanges <> "" And CmbPdfInsert.SelectedIndex = 0
        PdfPageNum = pdf1.Pages.Count
        NumN = Convert.ToInt32(NPdfSplitN.Value)
        ' An N of zero or at least the page count means the last page.
        If NumN >= PdfPageNum Or NumN = 0 Then NumN = PdfPageNum
        U = PdfPageNum
        PageGrid.Rows(Pi).Cells(4).Value = PdfPageNum
        Application.DoEvents()
        If Bl Then
            Psplit = GetPageRanges(PageRanges, PdfPageNum)  '获取页面范围
            RtSplit = Psplit.GetUpperBound(0)
        End If
        TF = False
        SplitR = SourcePdf.Pages.Count  '插入页的总页面数
        If CmbPdfInsert.SelectedIndex = 1 Then  '前插
            pdf1.Pages.Insert(1, SourcePdf.Pages)
            PCopy += 1
        ElseIf CmbPdfInsert.SelectedIndex = 2 Then   '后插
            pdf1.Pages.Add(SourcePdf.Pages)
            PCopy += 1
        ElseIf CmbPdfInsert.SelectedIndex = 3 Then   '首尾插
            pdf1.Pages.Insert(1, SourcePdf.Pages)
            PCopy += 1
            pdf1.Pages.Add(SourcePdf.Pages)
            PCopy += 1
        ElseIf CmbPdfInsert.SelectedIndex = 10 Then   '第N页后插
            ' After the last page the pages are appended rather than inserted at N+1.
            If NumN = PdfPageNum Then
                pdf1.Pages.Add(SourcePdf.Pages)
            Else
                pdf1.Pages.Insert(NumN + 1, SourcePdf.Pages)
            End If
            PCopy += 1
        ElseIf CmbPdfInsert.SelectedIndex = 11 Then   '第N页前插
            ' Inserting at N puts the source pages in front of page N; an N of zero, mapped to the
            ' last page, lands before that page.
            pdf1.Pages.Insert(NumN, SourcePdf.Pages)
            PCopy += 1
        ElseIf CmbPdfInsert.SelectedIndex = 4 Or CmbPdfInsert.SelectedIndex = 5 Then   '4:逐页后插；5：逐页前插
            ' For 3 pages with mode 5 the steps are 1,2,S,3 then 1,S,2,S,3 then S,1,S,2,S,3, with
            ' S the whole source; descending order keeps each original page number valid.
            For I = PdfPageNum To 1 Step -1
                If CmbPdfInsert.SelectedIndex = 5 Then
                    pdf1.Pages.Insert(I, SourcePdf.Pages)   '逐页前插
                Else
                    If I = PdfPageNum Then
                        pdf1.Pages.Add(SourcePdf.Pages)
                    Else
                        pdf1.Pages.Insert(I + 1, SourcePdf.Pages)   '逐页后插
                    End If
                End If
                PCopy += 1
                PageGrid.Rows(Pi).Cells(8).Value = "Pdf页面插入中..." & CStr(I) & "→1"
                Application.DoEvents()
                ' Here the half-way stop counts placements: 10 pages unvalidated stop after 6.
                If Not IsValidated And PCopy > U / 2 Or GetPrintingInfos.Abort Then Exit For
            Next
        ElseIf CmbPdfInsert.SelectedIndex = 6 Or CmbPdfInsert.SelectedIndex = 7 Then  '6:奇数页后插；7：奇数页前插
            For I = PdfPageNum To 1 Step -1
                ' Parity refers to the original numbering, which still holds because lower pages
                ' have not moved yet.
                If I Mod 2 = 1 Then
                    If CmbPdfInsert.SelectedIndex = 6 Then
                        If I = PdfPageNum Then
                            pdf1.Pages.Add(SourcePdf.Pages)     '奇数页后插
                        Else
                            pdf1.Pages.Insert(I + 1, SourcePdf.Pages)     '奇数页后插
                        End If
                    Else
                        pdf1.Pages.Insert(I, SourcePdf.Pages)         '奇数页前插
                    End If
                    PCopy += 1

                End If
                PageGrid.Rows(Pi).Cells(8).Value = "Pdf页面插入中..." & CStr(I) & "→1"
                Application.DoEvents()
                If Not IsValidated And PCopy > U / 2 Or GetPrintingInfos.Abort Then Exit For
            Next
        ElseIf CmbPdfInsert.SelectedIndex = 8 Or CmbPdfInsert.SelectedIndex = 9 Then  '8:偶数页后插；9：偶数页前插
            For I = PdfPageNum To 1 Step -1
                If I Mod 2 = 0 Then
                    If CmbPdfInsert.SelectedIndex = 8 Then
                        If I = PdfPageNum Then
                            pdf1.Pages.Add(SourcePdf.Pages)     '偶数页后插
                        Else
                            pdf1.Pages.Insert(I + 1, SourcePdf.Pages)     '偶数页后插
                        End If
                    Else
                        pdf1.Pages.Insert(I, SourcePdf.Pages)         '偶数页前插
                    End If
                    PCopy += 1
                End If
                PageGrid.Rows(Pi).Cells(8).Value = "Pdf页面插入中..." & CStr(I) & "→1"
                Application.DoEvents()
                If Not IsValidated And PCopy > U / 2 Or GetPrintingInfos.Abort Then Exit For
            Next
        Else
            ' Range mode: the source goes in before each page lying in any range. Psplit must hold
            ' items of the form "start-end", as each is split on '-' and both parts are read. Val
            ' gives 0 for non-numeric text.
            For I = PdfPageNum To 1 Step -1
                TF = False
                For P = 0 To RtSplit  '判断页面是否在页面范围内
                    Tempsplit = Psplit(P).Split("-")
                    If I >= Val(Tempsplit(0)) And I <= Val(Tempsplit(1)) Then
                        TF = True
                        Exit For
                    End If
                Next
                If TF Then
                    pdf1.Pages.Insert(I, SourcePdf.Pages)
                    PCopy += 1
                End If
                PageGrid.Rows(Pi).Cells(8).Value = "Pdf页面插入中..." & CStr(I) & "→1"
                Application.DoEvents()
                If Not IsValidated And PCopy > U / 2 Or GetPrintingInfos.Abort Then Exit For
            Next
        End If
        Do
            On Error Resume Next
            pdf1.Save(SavePath & "/" & PdfN & ".pdf")
            If Err.Number = 61 And GetPrintingInfos.Abort = False Then
                ResultCode = MsgBox(SavePath.Substring(0, 1) & "盘空间不足，请释放磁盘空间后重试保存！", vbRetryCancel, "消息")
                If ResultCode = vbCancel Then Exit Do
            End If
            Application.DoEvents()
        Loop Until Err.Number <> 61 Or GetPrintingInfos.Abort = True
        If Err.Number <> 0 Then
            PageGrid.Rows(Pi).Cells(8).Value = "保存失败：" & Err.Description
        Else
            PageGrid.Rows(Pi).Cells(8).Value = "Ok；共插入次数" & PCopy
        End If
        pdf1.Dispose()
    End Function

    ''' <summary>
    ''' Replaces pages chosen by CmbSplitPdf with all pages of SourcePdf by deleting a page and
    ''' inserting the source at its position, so the page count can change. SelectedIndex 0 uses
    ''' PageRanges, and PCopy counts replacements.
    ''' </summary>
    Private Function ReplacPdfPages(ByVal PdfFile As String, ByRef SourcePdf As Aspose.Pdf.Document, ByVal SavePath As String, ByVal Pi As Integer, Optional ByVal PageRanges As String = "") As Integer
        Dim PdfN As String '文件名
        Dim PdfPageNum As Integer 'pdf文件页数
        PdfN = System.IO.Path.GetFileNameWithoutExtension(PdfFile)
        Dim pdf1 As New Aspose.Pdf.Document(PdfFile)
        pdf1.Decrypt()  '解密
        Dim P, I, U As Integer, Ptemp As String = "", Psplit(), Tempsplit() As String, TF As Boolean
        Dim RtSplit, NumN, PCopy, SplitR As Integer '替换的分隔页 
        Dim Bl As Boolean = PageRanges <> "" And CmbSplitPdf.SelectedIndex = 0
        PdfPageNum = pdf1.Pages.Count
        NumN = Convert.ToInt32(NPdfSplitN.Value)
        If NumN > PdfPageNum Or NumN = 0 Then NumN = PdfPageNum
        U = PdfPageNum
        PageGrid.Rows(Pi).Cells(4).Value = PdfPageNum
        Application.DoEvents()
        If Bl Then
            Psplit = GetPageRanges(PageRanges, PdfPageNum)  '获取页面范围
            RtSplit = Psplit.GetUpperBound(0)
        End If
        TF = False
        SplitR = SourcePdf.Pages.Count  '插入页的总页面数
        If CmbSplitPdf.SelectedIndex = 1 Then  '首页
            pdf1.Pages.Delete(1)
            pdf1.Pages.Insert(1, SourcePdf.Pages)
            PCopy += 1
        ElseIf CmbSplitPdf.SelectedIndex = 2 Then   '尾页
            pdf1.Pages.Delete(PdfPageNum)
            pdf1.Pages.Add(SourcePdf.Pages)
            PCopy += 1
        ElseIf CmbSplitPdf.SelectedIndex = 3 Then   '首尾页
            ' The last page is handled first, while PdfPageNum still names it; replacing page 1
            ' first would move the last page by the source's size minus one.
            pdf1.Pages.Delete(PdfPageNum)
            pdf1.Pages.Add(SourcePdf.Pages)
            PCopy += 1
            pdf1.Pages.Delete(1)
            pdf1.Pages.Insert(1, SourcePdf.Pages)
            PCopy += 1
        ElseIf CmbSplitPdf.SelectedIndex = 6 Then   '第N页
            If NumN = PdfPageNum Then
                pdf1.Pages.Delete(PdfPageNum)
                pdf1.Pages.Add(SourcePdf.Pages)
            Else
                pdf1.Pages.Delete(NumN)
                pdf1.Pages.Insert(NumN, SourcePdf.Pages)
            End If
            PCopy += 1
        ElseIf CmbSplitPdf.SelectedIndex = 4 Or CmbSplitPdf.SelectedIndex = 5 Then   '4:奇数页；5：偶数页
            For I = PdfPageNum To 1 Step -1
                ' Parity is taken on the original numbers, and stepping down keeps them valid
                ' after each delete and insert.
                If (CmbSplitPdf.SelectedIndex = 5 And I Mod 2 = 0) Or (CmbSplitPdf.SelectedIndex = 4 And I Mod 2 = 1) Then '奇偶页替换
                    If I = PdfPageNum Then
                        pdf1.Pages.Delete(I)
                        pdf1.Pages.Add(SourcePdf.Pages)
                    Else
                        pdf1.Pages.Delete(I)
                        pdf1.Pages.Insert(I, SourcePdf.Pages)
                    End If
                    PCopy += 1
                End If
                PageGrid.Rows(Pi).Cells(8).Value = "Pdf页面替换中..." & CStr(I) & "→1"
                Application.DoEvents()
                If Not IsValidated And PCopy > U / 2 Or GetPrintingInfos.Abort Then Exit For
            Next
        Else
            ' Range mode first gathers matching pages, highest first, into a space-separated list.
            ' For ranges 2-3 and 5-5 on 6 pages the list is "5 3 2".
            Dim Ps() As String
            Dim Pps As String = ""
            Dim Pp As Integer
            For I = PdfPageNum To 1 Step -1
                TF = False
                For P = 0 To RtSplit  '判断页面是否在页面范围内
                    Tempsplit = Psplit(P).Split("-")
                    If I >= Val(Tempsplit(0)) And I <= Val(Tempsplit(1)) Then
                        TF = True
                        Exit For
                    End If
                Next
                If TF Then Pps = Pps & CStr(I) & " "
                ' PCopy is still zero in this loop, so only an abort stops it.
                If Not IsValidated And PCopy > U / 2 Or GetPrintingInfos.Abort Then Exit For
            Next
            If Pps.EndsWith(" ") Then Pps = Pps.Substring(0, Pps.Length - 1)
            Ps = Pps.Split(" ")
            Pp = Ps.GetUpperBound(0)
            ' A single listed page is replaced directly, appending if it was the last page.
            If Pp = 0 Then
                NumN = CInt(Ps(0))
                If NumN = PdfPageNum Then
                    pdf1.Pages.Delete(NumN)
                    pdf1.Pages.Add(SourcePdf.Pages)
                Else
                    pdf1.Pages.Delete(NumN)
                    pdf1.Pages.Insert(NumN, SourcePdf.Pages)
                End If
                PCopy += 1
            Else
                Dim TF1 As Boolean = False
                PCopy = 0
                ' Padding with spaces lets InStr match whole numbers, so " 1 " is not found inside
                ' " 12 ".
                Pps = " " & Pps & " "
                ' Listed pages are deleted while stepping down, and at the next unlisted page the
                ' source goes in right after it, so each consecutive run becomes one copy of the
                ' source. For "5 3 2" on 6 pages the result is 1,S,4,S,6, with PCopy at 2.
                For I = PdfPageNum To 1 Step -1
                    If InStr(Pps, " " & CStr(I) & " ") = 0 Then
                        If TF1 Then
                            ' I + 1 beyond the current page count means the deleted run reached
                            ' the end of the document, so the source pages go at the end.
                            If I + 1 > pdf1.Pages.Count Then
                                pdf1.Pages.Add(SourcePdf.Pages)
                            Else
                                pdf1.Pages.Insert(I + 1, SourcePdf.Pages)   '在已删除页面处插入
                            End If
                            TF1 = False
                            PCopy += 1
                        End If
                    ElseIf InStr(Pps, " " & CStr(I) & " ") Then
                        TF1 = True
                        pdf1.Pages.Delete(I)
                    End If
                    If Not IsValidated And I < PdfPageNum / 2 Or GetPrintingInfos.Abort Then Exit For
                    PageGrid.Rows(Pi).Cells(8).Value = "Pdf页面替换中...已替换：" & CStr(PCopy) & "；" & CStr(NumN) & "→1"
                    Application.DoEvents()
                Next
                ' A run reaching page 1 has no unlisted page below it, so its replacement goes at
                ' the front.
                If TF1 Then
                    pdf1.Pages.Insert(1, SourcePdf.Pages)
                End If
            End If
            PageGrid.Rows(Pi).Cells(8).Value = "Pdf页面替换中..." & CStr(NumN) & "→1"
            Application.DoEvents()
        End If
        Do
            On Error Resume Next
            pdf1.Save(SavePath & "/" & PdfN & ".pdf")
            If Err.Number = 61 And GetPrintingInfos.Abort = False Then
                ResultCode = MsgBox(SavePath.Substring(0, 1) & "盘空间不足，请释放磁盘空间后重试保存！", vbRetryCancel, "消息")
                If ResultCode = vbCancel Then Exit Do
            End If
            Application.DoEvents()
        Loop Until Err.Number <> 61 Or GetPrintingInfos.Abort = True
        If Err.Number <> 0 Then
            PageGrid.Rows(Pi).Cells(8).Value = "保存失败：" & Err.Description
        Else
            PageGrid.Rows(Pi).Cells(8).Value = "Ok；共替换次数" & PCopy
        End If
        pdf1.Dispose()
    End Function

    ''' <summary>
    ''' Looks for a top-level window whose title is the last segment of FolderPath. If none is found
    ''' it starts Explorer on the path unless NotOpenFold is set. If one is found it is either
    ''' closed, when CloseFold is set, or shown and activated.
    ''' </summary>
    Private Function OpenFolder(ByVal FolderPath As String, Optional ByVal CloseFold As Boolean = False, Optional ByVal NotOpenFold As Boolean = False) As Boolean
        Dim FoldName As String
        ' A path ending in a separator yields an empty name here, so the title search uses an
        ' empty string.
        FoldName = System.IO.Path.GetFileName(FolderPath)
        Dim hwnd, win As Integer
        hwnd = FindWindow(Nothing, FoldName)
        If hwnd = 0 Then
            If NotOpenFold = False Then Diagnostics.Process.Start("explorer.exe", FolderPath)
        Else
            If CloseFold Then
                Dim threadId As Integer
                threadId = GetWindowThreadProcessId(hwnd, win)
                ' Asks the found window to close.
                PostWindowMessage(New IntPtr(hwnd), &H10, IntPtr.Zero, IntPtr.Zero)
            Else
                ' Show command 4 displays the window at its last size and position without
                ' activating it; AppActivate then brings it forward by title.
                ShowWindow(hwnd, 4)
                AppActivate(FoldName)
            End If
        End If
    End Function
End Class
