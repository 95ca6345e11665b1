' Renders the pages of a PDF into image files for one row of PageGrid using Aspose.Pdf, and can
' also print a PDF. ExportPdfAsImages picks pages from the odd/even flags in TPdfToImagesRange,
' the CmbSplitPdf mode and a range string. Each chosen page is rendered to a JPEG in memory and
' then either saved as its own file or drawn onto one tall canvas; a saved file can be trimmed by
' an external Convert.exe, merged into a new PDF, or cut into tiles through SplitImage. Progress
' goes into cells 4 and 8 of the grid row, and IsValidated and the shared GetPrintingInfos.Abort
' flag can end the page loop early by jumping straight to the saving step. Disk-full errors (VB
' error 61) on a save bring up a retry prompt, and PringPDF sends a whole PDF to a named printer.
Option Explicit On
Imports System.Drawing.Printing
Imports Aspose.Pdf.Devices
Imports Aspose.Pdf.Facades

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Pi is the PageGrid row that shows this file's progress. PageRanges filters pages only when
    ''' it is non-empty and ExportAll is False, and the odd/even flags read from TPdfToImagesRange
    ''' take priority over both.
    ''' </summary>
    Private Function ExportPdfAsImages(PdfFile As String, SavePath As String, Pi As Integer, Optional ByVal PageRanges As String = "", Optional ByVal DPI As Integer = 300,
                                       Optional ByVal Quality As Integer = 90, Optional ByVal SaveExt As String = ".jpg", Optional ByVal ExportAll As Boolean = True) As Integer
        Dim PdfName As String = System.IO.Path.GetFileNameWithoutExtension(PdfFile)
        Dim Pdf As Aspose.Pdf.Document = New Aspose.Pdf.Document(PdfFile)
        Pdf.Decrypt()
        Dim TotalPages As Integer = 0
        Dim Pages As Integer
        Dim ExportRanges As Boolean = PageRanges <> "" And ExportAll = False
        Dim PageOK As Integer = 0
        Dim PdfNewPageNumber As String = ""
        Dim ArrRanges As String()
        Dim N As Integer
        ' The match ignores case: text containing "d1" selects odd pages and "d2" selects even
        ' pages. If both appear, the odd rule wins because JD is tested first in both loops.
        Dim JD As Boolean = TPdfToImagesRange.Text.Trim.ToLower.Contains("d1")
        Dim OU As Boolean = TPdfToImagesRange.Text.Trim.ToLower.Contains("d2")
        Dim TotalH As Integer, BmpTotalW As Long, BmpTotalH As Long, X As Integer, H As Integer, W As Integer
        Dim Bmp As Bitmap
        Dim GR As Graphics = Me.CreateGraphics()
        Dim RangeOK As Boolean = True
        Dim J1 As Long, J2 As Long
        Dim P As Process
        ' One Process object is prepared here and reused for every trim call, with only its
        ' Arguments changing per image. Each later use of P sits inside a ChAutoTrim check.
        If ChAutoTrim.Checked Then
            P = New Process
            With P
                .StartInfo.FileName = AppPath + "/Convert.exe"
                .StartInfo.CreateNoWindow = True
                .StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                .StartInfo.WorkingDirectory = AppPath
            End With
        End If
        Dim PdfMerger As Aspose.Pdf.Document
        ' PdfMerger starts empty and is saved after the loop. Pages are added to it only when
        ' auto-trim is also on.
        If ChTrimAndMerger.Checked Then PdfMerger = New Aspose.Pdf.Document
        Pages = Pdf.Pages.Count : TotalPages = Pages
        ' Cell 4 shows the page count; cell 8 holds the running status text.
        PageGrid.Rows(Pi).Cells(4).Value = Pages
        Application.DoEvents()
        ' ArrRanges is filled only for modes 0 and 5 and above. The range test in the loops
        ' reaches it only in those modes, because modes 1 to 4 are handled before the Case Else.
        If ExportRanges And Not JD And Not OU Then
            If CmbSplitPdf.SelectedIndex = 0 Or CmbSplitPdf.SelectedIndex >= 5 Then
                ArrRanges = GetPageRanges(PageRanges, Pages) : N = ArrRanges.GetUpperBound(0)
            End If
        End If
        ' This pre-pass measures the long-image canvas as the widest page and the sum of heights,
        ' in PDF page units. It uses the same selection rules as the main loop, so the canvas is
        ' sized for exactly the pages that will be drawn.
        If ChToLongImage.Checked Then '预处理
            For P1 As Integer = 1 To Pages
                If JD Then
                    RangeOK = ((P1 Mod 2) = 1)
                Else
                    If OU Then
                        RangeOK = ((P1 Mod 2) = 0)
                    Else
                        If Not ExportRanges Or CmbSplitPdf.SelectedIndex = 1 Then
                            RangeOK = True
                        Else
                            If CmbSplitPdf.SelectedIndex = 2 Then
                                ' Mode 2 moves the loop variable to the last page so only that
                                ' page is taken, and the Exit For at the end of the pass stops the
                                ' loop.
                                P1 = Pages : RangeOK = True
                            Else
                                Select Case CmbSplitPdf.SelectedIndex
                                    Case 3
                                        RangeOK = ((P1 Mod 2) = 1)
                                    Case 4
                                        RangeOK = ((P1 Mod 2) = 0)
                                    Case Else
                                        RangeOK = False
                                        ' Each entry is split on "-" and both parts are read with
                                        ' Val, so page 7 matches "5-9" but not "10-12".
                                        For i As Integer = 0 To N
                                            Dim Dpage = ArrRanges(i).Split("-")
                                            If P1 >= Val(Dpage(0)) And P1 <= Val(Dpage(1)) Then
                                                RangeOK = True : Exit For
                                            End If
                                        Next
                                End Select
                            End If
                        End If
                    End If
                End If
                If RangeOK Then
                    PageOK += 1
                    If BmpTotalW < Pdf.Pages(P1).PageInfo.Width Then BmpTotalW = Pdf.Pages(P1).PageInfo.Width
                    ' And binds tighter than Or, so the loop ends when IsValidated is False and
                    ' more than half the pages are counted, or whenever Abort is set. With 10
                    ' pages it stops after the 6th.
                    BmpTotalH += Pdf.Pages(P1).PageInfo.Height : If Not IsValidated And PageOK > TotalPages / 2 Or GetPrintingInfos.Abort Then GoTo SaveResults
                End If
                Application.DoEvents()
                ' Modes 1 and 2 take a single page, so the loop ends after its first pass: page 1
                ' for mode 1, the last page for mode 2.
                If CmbSplitPdf.SelectedIndex = 1 Or CmbSplitPdf.SelectedIndex = 2 Then Exit For
            Next
            ' The counter is reset so the main loop counts rendered pages afresh.
            PageOK = 0
        End If
        ' J1 and J2 keep the canvas size from the pre-pass, because BmpTotalW and BmpTotalH are
        ' reused below for pixel sizes of the drawn pictures.
        J1 = BmpTotalW : J2 = BmpTotalH : BmpTotalW = 0 : BmpTotalH = 0
        RangeOK = False
        For i As Integer = 1 To Pages
            PageGrid.Rows(Pi).Cells(8).Value = "Pdf导出为图片中..." & i & "/" & Pages : Application.DoEvents()
            If JD Then
                RangeOK = ((i Mod 2) = 1)
            Else
                If OU Then
                    RangeOK = ((i Mod 2) = 0)
                Else
                    If Not ExportRanges Or CmbSplitPdf.SelectedIndex = 1 Then
                        RangeOK = True
                    Else
                        If CmbSplitPdf.SelectedIndex = 2 Then
                            i = Pages : RangeOK = True
                        Else
                            Select Case CmbSplitPdf.SelectedIndex
                                Case 3
                                    RangeOK = ((i Mod 2) = 1)
                                Case 4
                                    RangeOK = ((i Mod 2) = 0)
                                Case Else
                                    RangeOK = False
                                    For ii As Integer = 0 To N
                                        Dim Dpage = ArrRanges(ii).Split("-")
                                        If i >= Val(Dpage(0)) And i <= Val(Dpage(1)) Then
                                            RangeOK = True : Exit For
                                        End If
                                    Next
                            End Select
                        End If
                    End If
                End If
            End If
            If RangeOK Then
                Dim ms As New IO.MemoryStream
                ' Normal exports render at 1.5 times the page size in points. For example, an A4
                ' page of 595×842 gives 892×1263, since 892.5 rounds to the even 892 when
                ' converted to Integer. Long images render at page size so they match the canvas
                ' measured in the pre-pass.
                Dim Jpeg = New JpegDevice(Pdf.Pages(i).PageInfo.Width * 1.5, Pdf.Pages(i).PageInfo.Height * 1.5, New Resolution(DPI), Quality)
                If ChToLongImage.Checked Then
                    Jpeg = New JpegDevice(Pdf.Pages(i).PageInfo.Width, Pdf.Pages(i).PageInfo.Height, New Resolution(DPI), Quality)
                End If
                Jpeg.Process(Pdf.Pages(i), ms)
                Dim img As Image = Drawing.Image.FromStream(ms)
                PageOK += 1
                If Not ChToLongImage.Checked Then
                    ' The save is retried while error 61 (disk full) occurs and Abort is not set.
                    ' Each On Error Resume Next statement also clears Err, so the loop condition
                    ' sees only the latest attempt. The extension is matched by substring, so
                    ' ".jpeg" and ".jpg" both take the JPEG branch.
                    Do
                        If SaveExt.Contains("jp") Then
                            On Error Resume Next
                            img.Save(SavePath & "/" & PdfName & "-" & i & SaveExt, System.Drawing.Imaging.ImageFormat.Jpeg)
                        ElseIf SaveExt.Contains("png") Then
                            On Error Resume Next
                            img.Save(SavePath & "/" & PdfName & "-" & i & SaveExt, System.Drawing.Imaging.ImageFormat.Png)
                        ElseIf SaveExt.Contains("gif") Then
                            On Error Resume Next
                            img.Save(SavePath & "/" & PdfName & "-" & i & SaveExt, System.Drawing.Imaging.ImageFormat.Gif)
                        ElseIf SaveExt.Contains("bmp") Then
                            On Error Resume Next
                            img.Save(SavePath & "/" & PdfName & "-" & i & SaveExt, System.Drawing.Imaging.ImageFormat.Bmp)
                        ElseIf SaveExt.Contains("tif") Then
                            On Error Resume Next
                            img.Save(SavePath & "/" & PdfName & "-" & i & SaveExt, System.Drawing.Imaging.ImageFormat.Tiff)
                        End If
                        If Err.Number = 61 And Not GetPrintingInfos.Abort Then
                            ' The prompt names the drive by the first character of SavePath.
                            ' Cancel leaves the loop with no file saved.
                            ResultCode = MsgBox(SavePath.Substring(0, 1) & "盘空间不足，请释放磁盘空间后重试保存！", MsgBoxStyle.RetryCancel, "消息")
                            If ResultCode = MsgBoxResult.Cancel Then Exit Do
                        End If
                    Loop While Err.Number = 61 And Not GetPrintingInfos.Abort
                    If ChAutoTrim.Checked Then
                        ' Convert.exe gets -trim with the same path as input and output, so the
                        ' saved image is replaced in place. The loop below keeps the UI responsive
                        ' until the process exits.
                        P.StartInfo.Arguments = "-trim """ & SavePath & "/" & PdfName & "-" & i & SaveExt & """  """ & SavePath & "/" & PdfName & "-" & i & SaveExt & """"
                        P.Start()
                        Do : Application.DoEvents() : Loop While P.HasExited = False
                        If ChTrimAndMerger.Checked Then
                            ' Each trimmed image becomes a one-page Tmp.pdf whose pages are
                            ' appended to PdfMerger. Tmp.pdf is overwritten for the next page.
                            ConvertImgToPdf(SavePath & "/" & PdfName & "-" & i & SaveExt, AppPath & "/Tmp.pdf")
                            Dim PDF1 As New Aspose.Pdf.Document(AppPath & "/Tmp.pdf")
                            PdfMerger.Pages.Add(PDF1.Pages)
                            PDF1.Dispose()
                            ' In this single-line If, both the error handler and the Kill run only
                            ' when the option is on. The image is removed after its pages are
                            ' already in PdfMerger.
                            If ChDelPdfPage.Checked And Not ChToLongImage.Checked Then On Error Resume Next : Kill(SavePath & "/" & PdfName & "-" & i & SaveExt)
                        End If
                    End If
                Else '继续转换
                    ' For long images the trim runs on a temporary Tmp.bmp beside the program. The
                    ' trimmed picture is loaded back so that its new size is what gets drawn.
                    If ChAutoTrim.Checked Then
                        img.Save(AppPath & "/Tmp.bmp") : img.Dispose() : img = Nothing
                        P.StartInfo.Arguments = "-trim """ & AppPath & "/Tmp.bmp"" """ & AppPath & "/Tmp.bmp"""
                        P.Start()
                        Do : Application.DoEvents() : Loop While P.HasExited = False
                        img = Drawing.Image.FromFile(AppPath & "/Tmp.bmp")
                    End If
                    ' BmpTotalW and BmpTotalH now collect the pixel width of the widest drawn
                    ' picture and the total height, which are used later to crop the canvas.
                    W = img.Width : H = img.Height
                    If BmpTotalW < W Then BmpTotalW = W
                    BmpTotalH += H
                End If
                If ChToLongImage.Checked Then
                    ' The canvas is made once, on the first drawn page, by stretching Canvas.jpg
                    ' to the J1×J2 size from the pre-pass.
                    If Bmp Is Nothing Then
                        Dim bmpTmp As Bitmap = Bitmap.FromFile(AppPath & "/Canvas.jpg")
                        Bmp = New Bitmap(bmpTmp, J1, J2)
                        bmpTmp.Dispose() : bmpTmp = Nothing
                        GR = System.Drawing.Graphics.FromImage(Bmp)
                    End If
                    ' Each picture is centred across the canvas and stacked below the previous
                    ' one. With a canvas 600 wide and a picture 500 wide, X is 50, and the picture
                    ' starts TotalH pixels down.
                    X = (Bmp.Width - W) / 2
                    GR.DrawImage(img, X, TotalH, W, H) : TotalH += H
                    img.Dispose() : img = Nothing
                Else
                    If CmbSplitPdf.SelectedIndex >= 5 Then
                        ' The tiles are cut from the page picture, so they take its size.
                        W = img.Width : H = img.Height : img.Dispose() : img = Nothing
                        Dim OutFile As String = SavePath & "/" & PdfName & "-" & i & SaveExt
                        ' Dir returns an empty string when the page file is missing, for example
                        ' after a cancelled save, and then no tiles are cut.
                        If Dir(OutFile) <> "" Then
                            ' X and TotalH are reused here as the tile origin. O keeps the current
                            ' status text so the tile count can be appended to it, and DD counts
                            ' tiles for that display.
                            X = 0 : TotalH = 0 : Dim DD As Integer = 1 : Dim TotalSplit As Integer = 0 : Dim SplitW As Integer = 0 : Dim SplitH As Integer = 0 : Dim O As String = PageGrid.Rows(Pi).Cells(8).Value
                            Select Case CmbSplitPdf.SelectedIndex
                                Case 5
                                    ' Mode 5 cuts top and bottom halves. H / 2 is a Double passed
                                    ' as Integer, so an odd height rounds to even: 1401 gives
                                    ' 700.5 and then 700.
                                    On Error Resume Next : SplitImage(OutFile, SavePath & "/" & PdfName & "-" & i & "-上" & SaveExt, 0, 0, W, H / 2, NQuality.Value)
                                    On Error Resume Next : SplitImage(OutFile, SavePath & "/" & PdfName & "-" & i & "-下" & SaveExt, 0, H / 2, W, H / 2, NQuality.Value)
                                Case 6
                                    ' Mode 6 cuts left and right halves in the same way.
                                    On Error Resume Next : SplitImage(OutFile, SavePath & "/" & PdfName & "-" & i & "-左" & SaveExt, 0, 0, W / 2, H, NQuality.Value)
                                    On Error Resume Next : SplitImage(OutFile, SavePath & "/" & PdfName & "-" & i & "-右" & SaveExt, W / 2, 0, W / 2, H, NQuality.Value)
                                Case 7
                                    ' Mode 7 cuts a grid: the width is divided into NPdfSplitN+1
                                    ' parts and the height into NPdfSplitCol+1 parts. With both
                                    ' set to 1, a 1000×1400 page gives four 500×700 tiles and
                                    ' TotalSplit is 4.
                                    SplitW = W / (NPdfSplitN.Value + 1) : SplitH = H / (NPdfSplitCol.Value + 1)
                                    TotalSplit = (NPdfSplitN.Value + 1) * (NPdfSplitCol.Value + 1)
                                    Dim NoBreak As Boolean
                                    ' The inner loop steps X right by SplitW per tile, and the
                                    ' outer loop steps TotalH down by SplitH per row. Tiles are
                                    ' named by their 1-based outer and inner indices, for example
                                    ' -(2×1).
                                    For p3 As Integer = 0 To NPdfSplitN.Value
                                        For p4 As Integer = 0 To NPdfSplitCol.Value
                                            On Error Resume Next : NoBreak = SplitImage(OutFile, SavePath & "/" & PdfName & "-" & i & "-(" & p3 + 1 & "×" & p4 + 1 & ")" & SaveExt, X, TotalH, SplitW, SplitH, NQuality.Value)
                                            ' SplitImage returns True only when the user cancels a
                                            ' disk-full prompt. That leaves both loops, and with
                                            ' ChSaveAs it also sets Abort so the page loop stops.
                                            If NoBreak Then Exit For
                                            X += SplitW
                                            PageGrid.Rows(Pi).Cells(8).Value = O & "；分切中..." & DD & "/" & TotalSplit : DD += 1

                                            Application.DoEvents()
                                        Next
                                        X = 0 : TotalH += SplitH : If NoBreak Then Exit For
                                    Next
                                    If NoBreak And ChSaveAs.Checked Then GetPrintingInfos.Abort = True
                            End Select
                            ' The full page image is deleted once its tiles are cut, so only the
                            ' tiles remain.
                            On Error Resume Next : Kill(OutFile)
                        End If
                    Else
                        img.Dispose() : img = Nothing
                    End If
                End If
                ' This is the pre-pass exit rule again, now counting rendered pages; the jump
                ' skips the final "Ok" status.
                If Not IsValidated And PageOK > TotalPages / 2 Or GetPrintingInfos.Abort Then GoTo SaveResults
            End If
            Application.DoEvents()
            If CmbSplitPdf.SelectedIndex = 1 Or CmbSplitPdf.SelectedIndex = 2 Then Exit For
        Next
        PageGrid.Rows(Pi).Cells(8).Value = "Ok；共转换" & PageOK
SaveResults:
        If ChTrimAndMerger.Checked Then
            ' With ChSaveAs on, the merged PDF goes one folder above SavePath: "D:/out/imgs" gives
            ' "D:/out/name.pdf". Otherwise it overwrites the source PDF.
            ResultCode = InStrRev(SavePath, "/")
            Dim SP As String = Strings.Left(SavePath, ResultCode - 1)
            Do
                If ChSaveAs.Checked Then
                    On Error Resume Next : PdfMerger.Save(SP & "/" & PdfName & ".pdf")
                    If Err.Number = 61 Then
                        ' Only Cancel leaves this loop. Any other answer retries while error 61
                        ' persists and Abort is off.
                        ResultCode = MsgBox(SP.Substring(0, 1) & "盘空间不足，请释放磁盘空间之后重试保存！", MsgBoxStyle.OkCancel Or vbYesNo Or MsgBoxStyle.Critical, "消息")
                        If ResultCode = MsgBoxResult.Cancel Then Exit Do
                    End If
                Else
                    On Error Resume Next : PdfMerger.Save(PdfFile)
                    If Err.Number = 61 Then
                        ResultCode = MsgBox(PdfFile.Substring(0, 1) & "盘空间不足，请释放磁盘空间之后重试保存！", MsgBoxStyle.OkCancel Or vbYesNo Or MsgBoxStyle.Critical, "消息")
                        If ResultCode = MsgBoxResult.Cancel Then Exit Do
                    End If
                End If
                Application.DoEvents()
            Loop While Err.Number = 61 And Not GetPrintingInfos.Abort
        End If
        ' The tall canvas is saved once after the loop, also on an early exit, with the same
        ' disk-full retry used for single pages.
        If ChToLongImage.Checked Then
            Do
                If SaveExt.Contains("jp") Then
                    On Error Resume Next
                    Bmp.Save(SavePath & "/" & PdfName & SaveExt, System.Drawing.Imaging.ImageFormat.Jpeg)
                ElseIf SaveExt.Contains("png") Then
                    On Error Resume Next
                    Bmp.Save(SavePath & "/" & PdfName & SaveExt, System.Drawing.Imaging.ImageFormat.Png)
                ElseIf SaveExt.Contains("gif") Then
                    On Error Resume Next
                    Bmp.Save(SavePath & "/" & PdfName & SaveExt, System.Drawing.Imaging.ImageFormat.Gif)
                ElseIf SaveExt.Contains("bmp") Then
                    On Error Resume Next
                    Bmp.Save(SavePath & "/" & PdfName & SaveExt, System.Drawing.Imaging.ImageFormat.Bmp)
                ElseIf SaveExt.Contains("tif") Then
                    On Error Resume Next
                    Bmp.Save(SavePath & "/" & PdfName & SaveExt, System.Drawing.Imaging.ImageFormat.Tiff)
                End If
                If Err.Number = 61 And Not GetPrintingInfos.Abort Then
                    ResultCode = MsgBox(SavePath.Substring(0, 1) & "盘空间不足，请释放磁盘空间后重试保存！", MsgBoxStyle.RetryCancel, "消息")
                    If ResultCode = MsgBoxResult.Cancel Then Exit Do
                End If
            Loop While Err.Number = 61 And Not GetPrintingInfos.Abort
            Bmp.Dispose() : Bmp = Nothing
            ' The saved canvas is then cropped from its top-left corner to the widest drawn
            ' picture and the summed picture heights, overwriting the same file at quality 90.
            On Error Resume Next : DrawPicZone(SavePath & "/" & PdfName & SaveExt, SavePath & "/" & PdfName & SaveExt, 0, 0, BmpTotalW, BmpTotalH, 90)

        End If
    End Function
    ''' <summary>
    ''' Wraps one DrawPicZone cut in the disk-full retry and returns True only when the user
    ''' cancels, otherwise False. The cut takes its quality from the NQuality control.
    ''' </summary>
    Private Function SplitImage(ByVal InputImageFile As String, ByVal OutFile As String, ByVal CutX As Integer, ByVal CutY As Integer, ByVal CutW As Integer, ByVal CutH As Integer,
                                Optional ByVal Quality As Integer = 80) As Boolean
        Do
            On Error Resume Next : DrawPicZone(InputImageFile, OutFile, CutX, CutY, CutW, CutH, NQuality.Value)
            If Err.Number = 61 Then
                ResultCode = MsgBox(OutFile.Substring(0, 1) & "盘空间不够，请释放磁盘空间之后再重试保存！", MsgBoxStyle.OkCancel Or vbCritical Or vbYesNo Or vbQuestion, "消息")
                If ResultCode = MsgBoxResult.Cancel Then SplitImage = True : Exit Do
            End If
        Loop While Err.Number = 61 And Not GetPrintingInfos.Abort
    End Function
    ''' <summary>
    ''' Prints the whole PDF on the named printer through PdfViewer, collated, with the given number
    ''' of copies. Duplex is used only when requested and when the printer reports it can. Of the
    ''' three PrintRange assignments, the last one, AllPages, is the value that stays.
    ''' </summary>
    Private Function PringPDF(ByVal PdfFile As String, PrintName As String, Optional Copies As Short = 1, Optional DualPrint As Boolean = False) As String
        Dim BindPdf1 = New Aspose.Pdf.Facades.PdfViewer
        Dim P As New Aspose.Pdf.Document(PdfFile)
        P.Decrypt()
        BindPdf1.BindPdf(P)
        Dim Settings As New Printing.PrinterSettings
        With Settings
            .PrinterName = PrintName
            .Copies = Copies
            .Collate = True
            If DualPrint And .CanDuplex Then
                .Duplex = Duplex.Vertical
                .PrintRange = PrintRange.SomePages
                .PrintRange = PrintRange.CurrentPage
                .PrintRange = PrintRange.AllPages
            End If
        End With
        BindPdf1.AutoResize = True
        BindPdf1.PrintDocumentWithSettings(Settings)
        BindPdf1.Close()
    End Function
End Class
