' Converts each file listed in PageGrid into the target chosen in CmbPdfConvertTo, writing results
' to the TOutputDir folder and each row's status to column 8. PDF rows load through Aspose.Pdf,
' and modes 1–3 and 6–7 save through an Aspose.Words document. Modes 8–9 turn image files into
' PDFs, with mode 8 able to tile several images onto one canvas. Mode 4 rebuilds a PDF from
' rendered page images, and mode 5 renders pages to PNG, has CutMedia32.exe make a clip per page,
' then joins the clips into an MP4. Errors are handled with On Error Resume Next and checks of
' Err; error 61, disk full, asks the user and jumps back to a label to retry. Temporary files
' under AppPath are shared between steps, and GetPrintingInfos.Abort and IsValidated decide how
' far the loops run.
Imports System.IO
Imports System.Drawing.Imaging
Imports Aspose.Pdf.Devices
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks the inputs, then walks the grid rows. Each mode's branch reads the row's path from
    ''' columns 3, 1 and 2, and writes the page count to column 4 and the outcome to column 8.
    ''' </summary>
    Private Sub CmdPdfConverter_Click(sender As Object, e As EventArgs) Handles CmdPdfConverter.Click
        If PageGrid.Rows.Count = 0 Then MsgBox("请先添加待打印的文档入列表！", vbCritical, "消息") : Exit Sub
        ' Dir returns an empty string when the folder does not exist. In that case the folder
        ' picker is opened and the click ends, so the user has to start the conversion again.
        If Dir(TOutputDir.Text, vbDirectory) = "" Then MsgBox("请先指定转换后的输出保存目录！", vbCritical, "消息") : TOutputDir_DoubleClick(sender, e) : Exit Sub
        ' Index 0 counts as no mode chosen, so mode 1 is preselected for the next click.
        If CmbPdfConvertTo.SelectedIndex = 0 Then MsgBox("请先选择转换处理的模式！", vbCritical, "消息") : CmbPdfConvertTo.SelectedIndex = 1 : Exit Sub
        ' The run goes on whether or not the login succeeds. The limits for non-members are
        ' applied later in the loop.
        If IsValidated = False Then VIPLogin(IsValidated, "请尚未登录VIP会员，将不能完全转换整份Pdf的所有页面！")
        ' It is paired with SetControlsState(False) at the end of this handler.
        SetControlsState(True)
        ' Video mode needs CutMedia32.exe. If it is absent, it is created as a copy of
        ' CutMedia32.dll, and any copy error is ignored.
        If CmbPdfConvertTo.SelectedIndex = 5 And Dir(AppPath & "/CutMedia32.exe", vbNormal) = "" Then
            ' Once set, Resume Next stays in effect for the rest of the procedure. Later failures
            ' therefore do not stop the loop and only show where Err is tested.
            On Error Resume Next
            FileCopy(AppPath & "/CutMedia32.dll", AppPath & "/CutMedia32.exe")
        End If
        Dim PDF As Aspose.Pdf.Document
        Dim WDoc As Aspose.Words.Document
        Dim FName As String, CimgFile As String = ""
        Dim BB As Integer, DD As Integer
        Dim MyImg As Bitmap
        Dim Lbit As Single
        Dim FW As Integer, FH As Integer
        Dim BmX As Integer, bmY As Integer
        Dim bIsCouple As Boolean = False
        ' The grid defaults to one image per sheet. CZImgPath is the working canvas bitmap that
        ' tiles are layered onto.
        Dim ImgRow As Integer = 1, ImgCol As Integer = 1, CZImgPath As String = AppPath & "/Canvas.bmp", ITotalImgs As Integer, Cpw As Integer, Cph As Integer
        ' FwRoundMargin is the gap around and between tiles, IntCR is the suffix counter for free
        ' output names, and IntCho numbers the combined sheet PDFs made in this run.
        Dim FwMargin As Integer = 0, FhMargin As Integer = 0, FwRoundMargin As Integer = 0, IntCR As Integer = 0, IntCho As Integer = 0
        '覆盖排列页模式
        If CmbPdfConvertTo.SelectedIndex = 8 And NImgCoupleRow.Value * NImgCoupleCol.Value > 1 Then
            ImgRow = NImgCoupleRow.Value : ImgCol = NImgCoupleCol.Value : ITotalImgs = ImgRow * ImgCol
            CimgFile = AppPath & "/Canvas.jpg"
            ' Canvas.jpg is first resized in place to 1654×2340, then copied at that size into
            ' Canvas.bmp, which becomes the working canvas.
            ZoomPic(CimgFile, CimgFile, 1654, 2340)
            CimgFile = AppPath & "/Canvas.jpg"
            ZoomPic(CimgFile, CZImgPath, 1654, 2340)
            CZImgPath = AppPath & "/Canvas.bmp"
            bIsCouple = True
            If ChAddSpace.Checked = True Then FwRoundMargin = 30
            ' Tile size is the canvas minus the outer margins and inner gaps, split evenly. For a
            ' 2×2 grid with a 30 px margin: (1654−60−30)/2 = 782 wide and (2340−60−30)/2 = 1125
            ' high.
            Cpw = (1654 - FwRoundMargin * 2 - (ImgCol - 1) * FwRoundMargin) / ImgCol
            Cph = (2340 - FwRoundMargin * 2 - (ImgRow - 1) * FwRoundMargin) / ImgRow
        End If
        ' In mode 8 with a grid, A is also advanced inside the tiling loop, so one pass of this
        ' loop can consume several rows.
        For A As Integer = 0 To PageGrid.Rows.Count - 1
            ' Example: on row index 1 of 4 rows, the bar shows 2/4×100 = 50.
            PrintProgressBar.Value = (A + 1) / PageGrid.Rows.Count * 100
            On Error Resume Next
            ' When A is 0 this refers to row −1; the error is swallowed by Resume Next.
            PageGrid.Rows(A - 1).Selected = False
            PageGrid.Rows(A).Selected = True
            PageGrid.FirstDisplayedScrollingRowIndex = A
            FName = PageGrid.Rows(A).Cells(3).Value & "/" & PageGrid.Rows(A).Cells(1).Value & "." & PageGrid.Rows(A).Cells(2).Value
            If PageGrid.Rows(A).Cells(2).Value.ToString.ToLower.Contains("pdf") Then
                ' Err is cleared so that the test below reflects only the PDF load. On failure the
                ' description goes into column 8 and the row is skipped.
                Err.Clear()
                PDF = New Aspose.Pdf.Document(FName)
                If Err.Number <> 0 Then PageGrid.Rows(A).Cells(8).Value = Err.Description : GoTo RNext
            ElseIf CmbPdfConvertTo.SelectedIndex = 4 Or CmbPdfConvertTo.SelectedIndex = 5 Or (IsValidated = False And CmbPdfConvertTo.SelectedIndex <= 3) Then
                ' These targets are made from the PDF's pages, so another file is passed over
                ' instead of being given the previous PDF's.
                PageGrid.Rows(A).Cells(8).Value = "非Pdf文件，已跳过" : GoTo RNext
            End If
            ' Column 4 starts with the PDF page count. The Words and image branches later
            ' overwrite it with their own count.
            PageGrid.Rows(A).Cells(4).Value = PDF.Pages.Count
' RPDF is the target used to reprocess the whole row after a disk-full error.
RPDF:
            Select Case CmbPdfConvertTo.SelectedIndex
                Case 1, 2, 3, 6, 7, 8, 9 'Word,Doc,Txt,Pdf
                    PageGrid.Rows(A).Cells(8).Value = "转换中..."
                    ' Non-members converting to modes 1–3 get a shortened document.
                    If IsValidated = False And CmbPdfConvertTo.SelectedIndex <= 3 Then
                        ' The bounds are evaluated once, and deleting from the end keeps the lower
                        ' page numbers valid. Example: for 10 pages, L runs 10 down to 5, removing
                        ' six pages and leaving 4.
                        For L As Integer = PDF.Pages.Count To PDF.Pages.Count \ 2 Step -1
                            PDF.Pages.Delete(L)
                        Next
                        ' The trimmed PDF is written to Tmp.pdf and released, so Aspose.Words can
                        ' load that file instead of the original.
                        PDF.Save(AppPath & "/Tmp.pdf") : PDF.Dispose() : PDF = Nothing
                        WDoc = New Aspose.Words.Document(AppPath & "/Tmp.pdf")
                    Else
                        ' Modes 8 and 9 work on image files, so no Words document is loaded for them.
                        If CmbPdfConvertTo.SelectedIndex < 8 Then WDoc = New Aspose.Words.Document(FName)
                    End If
' RWDoc is the retry point after a disk-full prompt. It repeats only the save for the current
' mode, reusing the document already loaded.
RWDoc:
                    Select Case CmbPdfConvertTo.SelectedIndex
                        Case 1
                            On Error Resume Next
                            ' Output files are named after the row's column 1 value and placed in
                            ' TOutputDir.
                            WDoc.Save(TOutputDir.Text & "/" & PageGrid.Rows(A).Cells(1).Value & ".docx", Aspose.Words.SaveFormat.Docx)
                            ' Column 4 now holds the Words page count, which can differ from the
                            ' PDF count set earlier.
                            PageGrid.Rows(A).Cells(4).Value = WDoc.PageCount
                        Case 2
                            On Error Resume Next
                            WDoc.Save(TOutputDir.Text & "/" & PageGrid.Rows(A).Cells(1).Value & ".doc", Aspose.Words.SaveFormat.Doc)
                            PageGrid.Rows(A).Cells(4).Value = WDoc.PageCount
                        Case 3
                            On Error Resume Next
                            WDoc.Save(TOutputDir.Text & "/" & PageGrid.Rows(A).Cells(1).Value & ".txt", Aspose.Words.SaveFormat.Text)
                        Case 6, 7
                            ' An existing output is kept, and the first free numbered name is used
                            ' instead. Example: if a.pdf and a-1.pdf exist, IntCR tries 1 (taken),
                            ' then 2 (free), and the file is saved as a-2.pdf.
                            If Dir(TOutputDir.Text & "/" & PageGrid.Rows(A).Cells(1).Value & ".pdf", vbNormal) <> "" Then
                                IntCR = 0
                                Do
                                    IntCR += 1
                                Loop Until Dir(TOutputDir.Text & "/" & PageGrid.Rows(A).Cells(1).Value & "-" & IntCR & ".pdf", vbNormal) = ""
                                On Error Resume Next
                                WDoc.Save(TOutputDir.Text & "/" & PageGrid.Rows(A).Cells(1).Value & "-" & IntCR & ".pdf", Aspose.Words.SaveFormat.Pdf)
                            Else
                                On Error Resume Next
                                WDoc.Save(TOutputDir.Text & "/" & PageGrid.Rows(A).Cells(1).Value & ".pdf", Aspose.Words.SaveFormat.Pdf)
                            End If
                            PageGrid.Rows(A).Cells(4).Value = WDoc.PageCount
                        Case 9
                            ' One image becomes one PDF named after the row.
                            ConvertImgToPdf(FName, TOutputDir.Text & "/" & PageGrid.Rows(A).Cells(1).Value & ".pdf")
                        Case 8
                            ' BmX and bmY are the centring offsets of the current image inside its
                            ' tile.
                            BmX = 0 : bmY = 0
                            If bIsCouple = True Then
                                ' FhMargin is the top edge of the current tile row, and FwMargin
                                ' is the left edge of the current tile.
                                FwMargin = FwRoundMargin : FhMargin = FwRoundMargin
                                ' ITotalImgs is recounted as tiles are placed on this sheet.
                                ITotalImgs = 0
                                For I As Integer = 0 To ImgRow - 1
                                    FwMargin = FwRoundMargin
                                    For J As Integer = 0 To ImgCol - 1
                                        ' The progress and selection updates are repeated here
                                        ' because A moves forward once per tile inside this loop.
                                        PrintProgressBar.Value = (A + 1) / PageGrid.Rows.Count * 100
                                        On Error Resume Next
                                        PageGrid.Rows(A - 1).Selected = False
                                        PageGrid.Rows(A).Selected = True
                                        PageGrid.FirstDisplayedScrollingRowIndex = A
                                        FName = PageGrid.Rows(A).Cells(3).Value & "/" & PageGrid.Rows(A).Cells(1).Value & "." & PageGrid.Rows(A).Cells(2).Value
                                        ' The image is opened only to read its size and is
                                        ' disposed straight away, so ZoomPic can open the same
                                        ' file.
                                        MyImg = System.Drawing.Image.FromFile(FName)
                                        FW = MyImg.Width : FH = MyImg.Height
                                        Lbit = FW / FH
                                        MyImg.Dispose() : MyImg = Nothing
                                        ' The image is scaled to fit the tile while keeping its
                                        ' aspect ratio. Example: a 2000×1000 image in a 782×1125
                                        ' tile gives 782×391, with BmX = 0 and bmY = (1125−391)/2
                                        ' = 367.
                                        If FW > Cpw Then FW = Cpw : FH = Cpw / Lbit
                                        If FH > Cph Then FH = Cph : FW = Cph * Lbit
                                        BmX = (Cpw - FW) / 2 : bmY = (Cph - FH) / 2
                                        On Error Resume Next
                                        ZoomPic(FName, AppPath & "/Tmp.bmp", FW, FH)
                                        On Error Resume Next
                                        ' The scaled Tmp.bmp is layered onto the canvas at the
                                        ' tile origin plus the centring offset, and the result is
                                        ' written back to the canvas file.
                                        PicsOverLayer(CZImgPath, AppPath & "/Tmp.bmp", CZImgPath, FwMargin + BmX, FhMargin + bmY, 0, 100)
                                        CZImgPath = AppPath & "/Canvas.bmp"
                                        ' The next tile starts one tile width plus one gap to the
                                        ' right.
                                        FwMargin += Cpw + FwRoundMargin
                                        ITotalImgs += 1
                                        PageGrid.Rows(A).Cells(8).Value = "Ok!"
                                        Application.DoEvents()
                                        ' Each tile uses up one grid row, so the index moves to
                                        ' the next file.
                                        A += 1
                                        ' Reaching the last row or an abort ends the sheet early,
                                        ' and a partly filled sheet is still saved below.
                                        If A > PageGrid.Rows.Count - 1 Or GetPrintingInfos.Abort = True Then Exit For
                                    Next
                                    ' The next tile row starts one tile height plus one gap lower.
                                    FhMargin += Cph + FwRoundMargin
                                    If A > PageGrid.Rows.Count - 1 Or GetPrintingInfos.Abort = True Then Exit For
                                Next
                                IntCho += 1
                                ' Each filled canvas becomes its own numbered PDF in the output
                                ' folder.
                                ConvertImgToPdf(CZImgPath, TOutputDir.Text & "/我的图片先排版再转Pdf-" & IntCho & ".pdf")
                                On Error Resume Next
                                PageGrid.Rows(A - 1).Selected = False
                                CimgFile = AppPath & "/Canvas.jpg"
                                ' The canvas bitmap is rebuilt from Canvas.jpg, so the next sheet
                                ' starts blank.
                                ZoomPic(CimgFile, CZImgPath, 1654, 2340)
                                CZImgPath = AppPath & "/Canvas.bmp" : A -= 1 ' back to the last row laid out, so Next goes on from the first one not laid out
                            Else
                                ' Without tiling, each image becomes its own PDF, using the same
                                ' free-name search as modes 6 and 7.
                                If Dir(TOutputDir.Text & "/" & PageGrid.Rows(A).Cells(1).Value & ".pdf", vbNormal) = "" Then
                                    ConvertImgToPdf(FName, TOutputDir.Text & "/" & PageGrid.Rows(A).Cells(1).Value & ".pdf")
                                Else
                                    IntCR = 0
                                    Do
                                        IntCR += 1
                                    Loop Until Dir(TOutputDir.Text & "/" & PageGrid.Rows(A).Cells(1).Value & "-" & IntCR & ".pdf", vbNormal) = ""
                                    ConvertImgToPdf(FName, TOutputDir.Text & "/" & PageGrid.Rows(A).Cells(1).Value & "-" & IntCR & ".pdf")
                                End If
                            End If
                            ' Each image row counts as one page.
                            PageGrid.Rows(A).Cells(4).Value = 1
                    End Select
                    ' Error 61 is disk full. Choosing Cancel sets Abort, which stops both the
                    ' retry and the outer loop.
                    If Err.Number = 61 And GetPrintingInfos.Abort = False Then
                        ResultCode = MsgBox(TOutputDir.Text.Substring(0, 1) & "盘空间不足，请释放磁盘空间之后重试保存！", vbExclamation + vbRetryCancel, "消息")
                        If ResultCode = vbCancel Then GetPrintingInfos.Abort = True
                    End If
                    ' Retrying jumps back to RWDoc and repeats the save for this row.
                    If Err.Number = 61 And GetPrintingInfos.Abort = False Then GoTo RWDoc
                    PageGrid.Rows(A).Cells(8).Value = If(Err.Number = 0, "Ok!", Err.Description)
                    ' The Words document reference is dropped before the next row.
                    WDoc = Nothing
                Case 4, 5 'MP4And插入页面分割
                    On Error Resume Next
                    ' TmpImages is emptied and recreated for every row, so page files from an
                    ' earlier PDF cannot be picked up.
                    Directory.Delete(AppPath & "/TmpImages", True) : Directory.CreateDirectory(AppPath & "/TmpImages")
                    ChDir(AppPath) ' CutMedia32 is given the TmpImages, Tmp.mp4 and List.txt paths relative to the program's folder
                    ' TVideoSize holds text such as "1280x720", which gives Lw = 1280 and Lh =
                    ' 720.
                    Dim Sizea() As String = TVideoSize.Text.Split("x")
                    Dim Lw As Integer = Sizea(0), Lh As Integer = Sizea(1)
                    CimgFile = AppPath & "/Canvas.jpg"
                    ' For video, Canvas.jpg is resized in place to the video size and serves as
                    ' the background when pages are letterboxed.
                    If CmbPdfConvertTo.SelectedIndex = 5 Then ZoomPic(CimgFile, CimgFile, Lw, Lh)
                    Dim Logomge As String = LLogoFile.Text
                    Dim PDFBuffer As Aspose.Pdf.Document
                    ' PDFBuffer collects the rebuilt pages and is created only for mode 4.
                    If CmbPdfConvertTo.SelectedIndex = 4 Then PDFBuffer = New Aspose.Pdf.Document()
                    Dim PDFMp41 As Aspose.Pdf.Document, VidString As String = ""
                    Dim Mwd As Integer, Mhd As Integer, Mwx As Integer
                    Dim MyBmT As Bitmap
                    If CmbPdfConvertTo.SelectedIndex = 5 Then
                        ' The logo is opened only to measure it. It is disposed right after, so
                        ' its file is free for PicsOverLayer later.
                        MyBmT = System.Drawing.Image.FromFile(Logomge)
                        If MyBmT Is Nothing Then
                            Logomge = LLogoFile.Text
                            MyBmT = System.Drawing.Image.FromFile(Logomge)
                        End If
                        MWd = MyBmT.Width : MHd = MyBmT.Height
                        MyBmT.Dispose()
                        MyBmT = Nothing
                    End If
                    ' Pages are 1-based in Aspose.Pdf.
                    For B As Integer = 1 To PDF.Pages.Count
                        PageGrid.Rows(A).Cells(8).Value = "转换中..." & B & "/" & PDF.Pages.Count
                        Dim Img As New System.IO.MemoryStream, Img1 As System.Drawing.Image
                        Dim JpgDevice1 As JpegDevice
                        ' Members get pages rendered at 1.5 times the page size. Both cases use
                        ' 300 dpi and JPEG quality 98.
                        If IsValidated = True Then
                            JpgDevice1 = New JpegDevice((PDF.Pages(B).PageInfo.Width * 1.5), (PDF.Pages(B).PageInfo.Height * 1.5), New Resolution(300), 98)
                        Else
                            JpgDevice1 = New JpegDevice(PDF.Pages(B).PageInfo.Width, PDF.Pages(B).PageInfo.Height, New Resolution(300), 98)
                        End If
                        ' The page is rendered into a memory stream and loaded from there as an
                        ' Image, so no temporary JPEG file is written.
                        JpgDevice1.Process(PDF.Pages(B), Img)
                        Img1 = System.Drawing.Image.FromStream(Img)
                        If CmbPdfConvertTo.SelectedIndex = 5 Then
' Rs1 retries the PNG save after a disk-full prompt. Cancel leaves the page loop and keeps the
' pages already done.
Rs1:
                            On Error Resume Next
                            Img1.Save(AppPath & "/TmpImages/" & B & ".png", ImageFormat.Png)
                            If Err.Number = 61 And GetPrintingInfos.Abort = False Then
                                ResultCode = MsgBox(AppPath.Substring(0, 1) & "盘空间不足，请释放磁盘空间之后重试保存！", vbExclamation + vbRetryCancel, "消息")
                                If ResultCode = vbCancel Then Exit For
                            End If
                            If Err.Number = 61 And GetPrintingInfos.Abort = False Then GoTo Rs1
                            FW = Img1.Width : FH = Img1.Height
                            Lbit = FW / FH : Img1.Dispose() : Img1 = Nothing
                            ' Both dimensions are rounded up to even numbers. Example: a width of
                            ' 1241 becomes 1242.
                            If FW Mod 2 = 1 Then FW += 1
                            If FH Mod 2 = 1 Then FH += 1
                            ' When pages may differ in size, each page is fitted inside the video
                            ' frame and kept even. Example: 1242×1754 into 1280×720 gives FH = 720
                            ' and FW = 720×1242/1754 ≈ 510.
                            If ChSizeNotSame.Checked = True Then
                                Lbit = FW / FH
                                If FW > Lw Then FH = Lw / Lbit : FW = Lw
                                If FH > Lh Then FW = Lh * Lbit : FH = Lh
                                If FW Mod 2 = 1 Then FW += 1
                                If FH Mod 2 = 1 Then FH += 1
                            End If
                            ' The page PNG is resized in place to the computed size.
                            ZoomPic(AppPath & "/TmpImages/" & B & ".png", AppPath & "/TmpImages/" & B & ".png", FW, FH)
                            If ChSizeNotSame.Checked = True Then
                                ' The fitted page is centred on the video-sized canvas, and the
                                ' result replaces the page PNG. Example: FW = 510 gives BmX =
                                ' (1280−510)/2 = 385 and bmY = 0.
                                BmX = (Lw - FW) / 2 : bmY = (Lh - FH) / 2
                                PicsOverLayer(CimgFile, AppPath & "/TmpImages/" & B & ".png", AppPath & "/TmpImages/" & B & ".png", BmX, bmY, 0, 100)
                            End If
                            If ChLogo.Checked = True Then
                                ' Positions form a 3×3 layout with a 10 px inset from the edges:
                                ' 0–2 along the top, 3–5 across the middle, 7 and 8 along the
                                ' bottom, and any other index at the bottom right. The offsets are
                                ' computed from FW and FH.
                                Select Case CmbLogoPosition.SelectedIndex
                                    Case 0 : BmX = 10 : bmY = 10
                                    Case 1 : bmY = 10 : BmX = (FW - Mwd) / 2
                                    Case 2 : bmY = 10 : BmX = FW - Mwd - 10
                                    Case 3 : BmX = 10 : bmY = (FH - MHd) / 2
                                    Case 4 : BmX = (FW - Mwd) / 2 : bmY = (FH - MHd) / 2
                                    Case 5 : BmX = FW - Mwd - 10 : bmY = (FH - MHd) / 2
                                    Case 7 : BmX = 10 : bmY = FH - Mhd - 10
                                    Case 8 : BmX = (FW - Mwd) / 2 : bmY = FH - MHd - 10
                                    Case Else : BmX = FW - Mwd - 10 : bmY = FH - MHd - 10
                                End Select
                                PicsOverLayer(AppPath & "/TmpImages/" & B & ".png", LLogoFile.Text, AppPath & "/TmpImages/" & B & ".png", BmX, bmY, 0, 100)
                            End If
                            If ChTextLogo.Checked = True Then
                                ' The text logo is sized with MeasureString, so its placement uses
                                ' the same position rules as the image logo.
                                Dim MyBb As Bitmap = System.Drawing.Image.FromFile(AppPath & "/TmpImages/" & B & ".png"), g As Graphics = System.Drawing.Graphics.FromImage(MyBb)
                                Dim MyBrush As New SolidBrush(PColor.BackColor)
                                Dim MyFont As New Font("微软雅黑", NTextSize.Value, System.Drawing.FontStyle.Bold, GraphicsUnit.Pixel)
                                Dim S1 As SizeF = g.MeasureString(TTextLogo.Text, MyFont)
                                Mwd = S1.Width : MHd = S1.Height
                                Select Case CmbTextPosition.SelectedIndex
                                    Case 0 : BmX = 10 : bmY = 10
                                    Case 1 : bmY = 10 : BmX = (FW - Mwd) / 2
                                    Case 2 : bmY = 10 : BmX = FW - Mwd - 10
                                    Case 3 : BmX = 10 : bmY = (FH - MHd) / 2
                                    Case 4 : BmX = (FW - Mwd) / 2 : bmY = (FH - MHd) / 2
                                    Case 5 : BmX = FW - Mwd - 10 : bmY = (FH - MHd) / 2
                                    Case 7 : BmX = 10 : bmY = FH - Mhd - 10
                                    Case 8 : BmX = (FW - Mwd) / 2 : bmY = FH - MHd - 10
                                    Case Else : BmX = FW - Mwd - 10 : bmY = FH - MHd - 10
                                End Select
                                g.DrawString(TTextLogo.Text, MyFont, MyBrush, BmX, bmY)
                                ' An image opened with FromFile keeps its file locked until
                                ' disposed. The drawing is therefore saved as a -bak file first,
                                ' and after disposal it replaces the original through Kill and
                                ' Rename.
                                g.Save() : MyBb.Save(AppPath & "/TmpImages/" & B & "-bak.png")
                                MyBb.Dispose() : MyBb = Nothing : g.Dispose() : g = Nothing
                                On Error Resume Next
                                Kill(AppPath & "/TmpImages/" & B & ".png")
                                On Error Resume Next
                                Rename(AppPath & "/TmpImages/" & B & "-bak.png", AppPath & "/TmpImages/" & B & ".png")
                            End If
                            ' PlayTime is the number of times the single-image clip is listed for
                            ' joining. Example: an NPdfPlayTime of 2 gives 60 entries.
                            Dim MyP4 As New Process(), PlayTime As Integer = NPdfPlayTime.Value * 30, bItem As String = ""
                            Dim MCmd As String, PPId As Integer, B1 As Integer, B2 As Integer
                            ' The first call turns the page PNG into the short clip Tmp.mp4,
                            ' overwriting any earlier one.
                            MCmd = "-f image2 -i TmpImages/" & B & ".png  -loop 1 -r 30 -y -q:v 0 -crf 22 -vcodec mpeg4 Tmp.mp4"
                            ' Shell returns the process id, which is used to wait for CutMedia32
                            ' to exit before the output is read.
                            PPId = Shell(AppPath & "/CutMedia32.exe " & MCmd, AppWinStyle.Hide) : MyP4 = Process.GetProcessById(PPId) : MyP4.WaitForExit() : Sleep(200)
                            B1 = 0
                            ' The wait lasts until the file size is the same over a 200 ms gap. If
                            ' the file is missing, FileLen fails, both sizes stay 0, and the wait
                            ' ends.
                            Do
                                B1 = 0
                                On Error Resume Next
                                B1 = FileLen(AppPath & "/Tmp.mp4")
                                Application.DoEvents()
                                Sleep(200) : B2 = 0
                                On Error Resume Next
                                B2 = FileLen(AppPath & "/Tmp.mp4")
                            Loop Until B1 = B2
                            ' The page PNG is no longer needed once its clip exists.
                            Kill(AppPath & "/TmpImages/" & B & ".png") : bItem = ""
                            For M As Integer = 1 To PlayTime
                                bItem = bItem & "file 'Tmp.mp4'" & vbCrLf
                            Next
                            File.WriteAllText(AppPath & "/List.txt", bItem)
                            ' The second call joins the repeated Tmp.mp4 entries from List.txt
                            ' into this page's clip, TmpImages/B.mp4.
                            MCmd = "-f concat -i List.txt -y -q:v 0 -crf 22 TmpImages/" & B & ".mp4"
                            PPId = Shell(AppPath & "/CutMedia32.exe " & MCmd, AppWinStyle.Hide) : MyP4 = Process.GetProcessById(PPId) : MyP4.WaitForExit() : Sleep(200)
                            B1 = 0
                            Do
                                B1 = 0
                                On Error Resume Next
                                B1 = FileLen(AppPath & "/TmpImages/" & B & ".mp4")
                                Application.DoEvents()
                                Sleep(200) : B2 = 0
                                On Error Resume Next
                                B2 = FileLen(AppPath & "/TmpImages/" & B & ".mp4")
                            Loop Until B1 = B2
                            ' VidString collects the page clips in page order for the final join.
                            VidString &= "file 'TmpImages/" & B & ".mp4'" & vbCrLf
                        ElseIf CmbPdfConvertTo.SelectedIndex = 4 Then
                            On Error Resume Next
                            ' For mode 4, the rendered page goes through Tmp.png into a one-page
                            ' Tmp.pdf, whose pages are appended to PDFBuffer.
                            Img1.Save(AppPath & "/Tmp.png", ImageFormat.Png)
                            Img1.Dispose() : Img1 = Nothing
                            ConvertImgToPdf(AppPath & "/Tmp.png", AppPath & "/Tmp.pdf")
                            PDFMp41 = New Aspose.Pdf.Document(AppPath & "/Tmp.pdf")
                            PDFBuffer.Pages.Add(PDFMp41.Pages)
                            PDFMp41.Dispose() : PDFMp41 = Nothing
                        End If
                        ' Non-members stop after half the pages. The clips made so far are still
                        ' joined into the output video below, and the pages so far saved as a PDF.
                        If IsValidated = False And B > PDF.Pages.Count / 2 Or GetPrintingInfos.Abort = True Then
                            ' And binds tighter than Or, so an abort alone also ends the loop. In
                            ' mode 5, the clips made so far are left for the final join.
                            If CmbPdfConvertTo.SelectedIndex = 5 Then Exit For
                            ' In mode 4, the original page B is also added to the buffer before
                            ' stopping.
                            PDFBuffer.Pages.Add(PDF.Pages(B))
                            Exit For
                        End If
                        Application.DoEvents()
                    Next
                    If CmbPdfConvertTo.SelectedIndex = 4 Then
RMp4:
                        ' With ChSaveAs checked, the result goes to the output folder. Otherwise
                        ' it is saved over the source file at FName.
                        If ChSaveAs.Checked = True Then
                            On Error Resume Next
                            PDFBuffer.Save(TOutputDir.Text & "/" & PageGrid.Rows(A).Cells(1).Value & ".pdf")
                            If Err.Number = 61 And GetPrintingInfos.Abort = False Then
                                ResultCode = MsgBox(TOutputDir.Text.Substring(0, 1) & "盘空间不足，请释放磁盘空间之后重试保存！", vbExclamation + vbRetryCancel, "消息")
                                If ResultCode = vbCancel Then GetPrintingInfos.Abort = True : GoTo RMp4End
                            End If
                        Else
                            On Error Resume Next
                            PDFBuffer.Save(FName)
                            If Err.Number = 61 And GetPrintingInfos.Abort = False Then
                                ResultCode = MsgBox(FName.Substring(0, 1) & "盘空间不足，请释放磁盘空间之后重试保存！", vbExclamation + vbRetryCancel, "消息")
                                If ResultCode = vbCancel Then GetPrintingInfos.Abort = True : GoTo RMp4End
                            End If
                        End If
                        ' A disk-full error that was not cancelled jumps back to RMp4 and repeats
                        ' the chosen save.
                        If Err.Number = 61 And GetPrintingInfos.Abort = False Then GoTo RMp4
RMp4End:
                        Application.DoEvents()
                    ElseIf CmbPdfConvertTo.SelectedIndex = 5 Then
                        Dim MyP41 As New Process(), PlayTime As Integer = NPdfPlayTime.Value * 30, bItem As String = ""
                        Dim MCmd As String, PPId As Integer, B1 As Integer, B2 As Integer
                        ' List.txt is overwritten with the list of page clips, replacing the
                        ' per-page repeat list.
                        File.WriteAllText(AppPath & "/List.txt", VidString)
                        ' The page clips are joined with -c copy into an MP4 in the output folder,
                        ' named after the row. The path is quoted so that spaces survive the
                        ' command line.
                        MCmd = "-f concat -i List.txt -y -c copy """ & TOutputDir.Text & "/" & PageGrid.Rows(A).Cells(1).Value & ".mp4"""
                        PageGrid.Rows(A).Cells(8).Value = "视频生成中..."
                        PPId = Shell(AppPath & "/CutMedia32.exe " & MCmd, AppWinStyle.Hide) : MyP41 = Process.GetProcessById(PPId) : MyP41.WaitForExit() : Sleep(200)
                        B1 = 0
                        Do
                            B1 = 0
                            On Error Resume Next
                            B1 = FileLen(TOutputDir.Text & "/" & PageGrid.Rows(A).Cells(1).Value & ".mp4")
                            Application.DoEvents()
                            Sleep(200) : B2 = 0
                            On Error Resume Next
                            B2 = FileLen(TOutputDir.Text & "/" & PageGrid.Rows(A).Cells(1).Value & ".mp4")
                        Loop Until B1 = B2
                        ' The size is reported in megabytes to three decimals. Example: 5,242,880
                        ' bytes shows as 5Mb.
                        PageGrid.Rows(A).Cells(8).Value = "Ok!" & Math.Round((FileLen(TOutputDir.Text & "/" & PageGrid.Rows(A).Cells(1).Value & ".mp4") / 1024 / 1024), 3) & "Mb"
                    End If
                    PageGrid.Rows(A).Cells(8).Value = If(Err.Number = 0, "Ok!", Err.Description)
            End Select
            ' If error 61 is still set and the run was not cancelled, the whole row is processed
            ' again from RPDF.
            If Err.Number = 61 And GetPrintingInfos.Abort = False Then GoTo RPDF
RNext:
            ' And binds tighter than Or. Non-members stop after row index 3, so they get at most
            ' four rows, and an abort always ends the loop.
            If IsValidated = False And A >= 3 Or GetPrintingInfos.Abort = True Then Exit For
            Application.DoEvents()
        Next
        ResultCode = MsgBox("转换完毕！" & vbCrLf & "要打开输出目录吗？", vbInformation + vbYesNo, "消息")
        ' Opens the output folder only if the user answers Yes.
        If ResultCode = vbYes Then OpenFolder(TOutputDir.Text, False, False)
        ' Restores the controls switched by SetControlsState(True) at the start.
        SetControlsState(False)
    End Sub

End Class
