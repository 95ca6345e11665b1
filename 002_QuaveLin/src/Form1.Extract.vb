' Extracts images, embedded audio and video, or text that matches a regular expression from every
' PDF listed in PageGrid, and writes the results under one folder per document. The click handler
' runs one pass per grid row: it opens and decrypts the document, then follows one of three paths.
' These are text data through FindOrExtractFromParagraph, manual audio capture while Acrobat plays
' the file, or automatic extraction of image placements and media annotations. PageGrid cells
' carry each row's source path, page count, first media type and status text.
' GetPrintingInfos.Abort is polled throughout to stop early, and 通用.IsValidated limits unvalidated
' runs to about half of each page's items. Audio paths collect in ListBox1, and CutMedia32.exe can
' merge them into one file for each document.
Imports Aspose.Pdf.Text
Imports System.IO
Imports System.Runtime.InteropServices

Imports ThoughtWorks.QRCode
Imports Aspose.Words.Properties
Imports Aspose.Pdf
Imports System.Threading
Imports System.Drawing.Imaging
Imports Aspose.Pdf.Facades
Imports System.Linq.Expressions
Imports System.Diagnostics.Eventing.Reader
Imports System.ComponentModel
Imports Aspose.Pdf.Annotations
Imports System.Text
Imports System.Management

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks the options first and returns before any work if a needed choice is missing. It then
    ''' processes the grid rows in order and finally offers to open the output. On Error Resume
    ''' Next, once executed, stays active for the rest of the procedure, so later runtime errors are
    ''' skipped rather than raised.
    ''' </summary>
    Private Sub CmdDrawMedia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdDrawMedia.Click
        Dim OutputDir As String
        Dim SRC As String
        Dim Src_dir As String
        Dim N As Integer, M As Integer, Pg As Aspose.Pdf.Page, Ci As Integer
        Dim XQ As Integer, YQ As Integer
        Dim ANC As Aspose.Pdf.Annotations.Annotation, ANNX As String
        Dim AF As String
        ' CN6 and CN4 number the audio and video files being named and are reset per page unless
        ' numbering runs across the document. CN5 and CN2 count the audio and video saved for the
        ' current document. CN7 is the 1-based page number in the image pass.
        Dim CN2 As Integer, CN4 As Integer, CN5 As Integer, CN6 As Integer, CN7 As Integer, TP As String, CX1 As Integer
        Dim Pgs As Integer, Img As ImagePlacement, BD As Bitmap
        Dim VMd As Integer, Nw As String, Ms As String, StC As Long
        Dim WiC As Integer, HgC As Integer, BmW As Integer, BmH As Integer
        Dim OutMsg As String
        Dim QHT As String
        Dim Cf As Boolean, Mf As Boolean
        Dim ImgC As Long, ImgL As Single, Imgd As Single, ImgW As Single, ImgH As Single
        ' Counts how many kinds of output are ticked. At the end this decides whether the document
        ' folder or a single file is shown.
        Dim WithData As Integer = 0
        Dim Doc1 As Document

        Dim 数据提取行 As String
        Dim 数据输出目录 As String
        Dim PageData As Integer
        Dim MB As Double

        ' Each ticked kind adds one, so ticking images and audio gives 2.
        If ChDrawPics.Checked Then WithData += 1
        If ChDrawAudios.Checked Then WithData += 1
        If ChDrawVideos.Checked Then WithData += 1
        If ChDrawData.Checked Then WithData += 1

        GetPrintingInfos.Abort = False
        If ChDrawData.Checked Then
            ' Text data goes to one text file, so the count is forced to 1 whatever else is
            ' ticked.
            WithData = 1 '只有一个文本文件输出内容
        Else
            ' Without data mode at least one media kind must be ticked. Audio is then ticked so
            ' that the next click has a valid choice.
            If WithData = 0 Or (Not ChDrawAudios.Checked And Not ChDrawVideos.Checked And Not ChDrawPics.Checked) Then
                MsgBox("请至少勾选提取1种资源！", vbCritical, "消息")
                ChDrawAudios.Checked = True
                Exit Sub
            End If
        End If
        If PageGrid.Rows.Count = 0 Then
            MsgBox("请先添加待处理的Pdf文档入列表！", vbCritical, "消息")
            MenuFiles.Select() : Exit Sub
        End If
        If Not ChSaveInSameFold.Checked Then
            ' Dir with vbDirectory returns "" when the folder is missing. The output-folder
            ' handler is called so the user can pick one, and the check is repeated before giving
            ' up.
            If Dir(TOutputDir.Text, vbDirectory) = "" Then
                MsgBox("请指定提取的资源输出保存目录！", vbCritical, "消息")
                MenuSubOutputDir_Click(sender, e)
                If Dir(TOutputDir.Text, vbDirectory) = "" Then Exit Sub
            End If
        End If
        If ChDrawData.Checked Then
            '正则表达式有效吗？
            If CmbDataPattern.SelectedIndex = 0 And (TDrawDataPattern.Text.Trim = "" Or TDrawDataPattern.Text.Trim = TDrawDataPattern.Tag) Then
                MsgBox("待提取的纯文本数据的正则表达式未指定！", vbCritical, "消息")
                TDrawDataPattern.SelectAll() : TDrawDataPattern.Focus() : Exit Sub
            End If
        End If
        ' The run goes on even when not validated. Later checks cut each page short after about
        ' half its items while 通用.IsValidated is False.
        VIPLogin(通用.IsValidated, "您尚未会员登录，将只提取每页Pdf中的部分元素即提前终止处理。")

        ' Paired with SetControlsState(False) near the end, so every path that reaches the end
        ' restores the controls.
        SetControlsState(True)

        Dim F1 As String = ""
        Dim N2 As Integer

        Dim PE As New PdfExtractor
        Dim WD4 As Integer, AF_ As Integer, VF_ As Integer

        Dim N3 As Integer, N4 As Integer
        Dim AD As String

        数据提取行 = ""
        ' Hidden and reset to 0 here. The Acrobat path and the end of the run set Tag to 1 when
        ' media files are left to merge.
        MenuOpMergerMedia.Visible = False : MenuOpMergerMedia.Tag = 0

        ' The merge step runs CutMedia32.exe, so it is created by copying the .dll beside it when
        ' absent. It is deleted again at the end of a merging run. A failed copy is skipped by
        ' Resume Next.
        If ChDrawAudios.Checked And ChMergeAfter.Checked And Dir(通用.AppPath & "/CutMedia32.exe", vbNormal) = "" Then
            On Error Resume Next
            FileCopy(通用.AppPath & "/CutMedia32.dll", 通用.AppPath & "/CutMedia32.exe")
        End If

        Dim AnnotFilter As String = ""

        ' Preset 7 builds one combined pattern from the numbers chosen in the pattern box (e.g.
        ' "2|3|4"). Each number adds one alternative, joined by "|".
        If ChDrawData.Checked And CmbDataPattern.SelectedIndex = 7 Then
            ' Contains receives an Integer that is converted to its digit string, so this tests
            ' whether the box text contains "2". Options are added in the fixed order 2, 6, 5, 4,
            ' 7 no matter how the user typed them.
            If TDrawDataPattern.Text.Contains(2) Then
                ' Two alternative e-mail forms, joined by "|".
                AnnotFilter = "\b[A-Za-z0-9._%+-]+@[A-Za-z0-9.-]+\.[A-Z|a-z]{2,}\b|\w+([-+.]\w+)*@\w+([-.]\w+)* .w+([-.]\w+)*"
            End If
            If TDrawDataPattern.Text.Contains(6) Then
                ' Eighteen characters: a nonzero digit, sixteen digits, then a digit or X.
                AnnotFilter = AnnotFilter & "|[1-9][0-9]{16}[0-9X]"
            End If
            If TDrawDataPattern.Text.Contains(5) Then
                ' Five to thirteen digits with an optional qq, QQ or 扣扣 prefix.
                AnnotFilter = AnnotFilter & "|(qq|QQ|扣扣)?\d{5,13}"
            End If
            If TDrawDataPattern.Text.Contains(4) Then
                ' Any run of ten or more digits, or a number starting with 0 plus a two- or
                ' three-digit area part, with an optional dash or space.
                AnnotFilter = AnnotFilter & "|\d{10,}|\d{10}|0\d{2}([\- ])?\d{8}|0\d{3}([\- ])?\d{7,8}|0\d{9,10}"
            End If
            If TDrawDataPattern.Text.Contains(7) Then
                ' A host of two or three dot-separated parts with an optional http, https or ftp
                ' scheme. An optional path runs until whitespace, a comma or a semicolon.
                AnnotFilter = AnnotFilter & "|(https\:\/\/|http\:\/\/|ftp\:\/\/)?([a-zA-Z0-9]+)\.([a-zA-Z0-9]+)(\.[a-zA-Z0-9]+)?(\/[^\s\,，；; ]+)?"
            End If
            ' When option 2 is absent the pattern starts with "|". For example "6|5" would yield
            ' "|[1-9]…|(qq…", and the leading bar is dropped here.
            If AnnotFilter.StartsWith("|") Then AnnotFilter = Mid(AnnotFilter, 2)
        Else
            ' Every preset other than 7 passes the trimmed box text on as the pattern.
            AnnotFilter = TDrawDataPattern.Text.Trim
        End If
        '对待处理的每个Pdf文件建立子目录：
        For N = 0 To PageGrid.Rows.Count - 1
            ' Abort is checked before each document, so a stop request ends the run between rows.
            If GetPrintingInfos.Abort Then Exit For

            ' Cell 5 will hold "extension|folder" of the first video saved and cell 6 the same for
            ' audio. They are cleared so a rerun does not show stale values.
            PageGrid.Rows(N).Cells(5).Value = "" : PageGrid.Rows(N).Cells(6).Value = ""

            ' All per-document counters start from zero, so the status text of each row covers
            ' only that document.
            M = 0 : N2 = 0 : CN6 = 0 : CN5 = 0 : CN4 = 0 : CN2 = 0 : N3 = 0 : WD4 = 0 : VF_ = 0 : AF_ = 0
            CN7 = 0

            ' Grid columns 3, 1 and 2 hold folder, base name and extension, for example "D:/in" +
            ' "/" + "Book" + "." + "pdf".
            SRC = PageGrid.Rows(N).Cells(3).Value & "/" & PageGrid.Rows(N).Cells(1).Value & "." & PageGrid.Rows(N).Cells(2).Value 'Pdf文档源

            ' The list is cleared per document, so each merge only joins that document's audio.
            If ChMergeAfter.Checked And ChDrawAudios.Checked Then ListBox1.Items.Clear()

            ' The output folder is named after the document. It sits either beside the source file
            ' or under the chosen output folder, and always ends with "/".
            If ChSaveInSameFold.Checked Then
                OutputDir = PageGrid.Rows(N).Cells(3).Value & "/" & PageGrid.Rows(N).Cells(1).Value & "/"
            Else
                OutputDir = TOutputDir.Text & "/" & PageGrid.Rows(N).Cells(1).Value & "/"
            End If

            '在每个Pdf文档目录下新建资源目录：
            If ChDrawAudios.Checked Then
                ' Deleting and recreating the folder removes files from an earlier run. Failures,
                ' such as a missing folder, are skipped. The video and image folders are not
                ' touched in Acrobat mode, which captures only audio.
                On Error Resume Next : IO.Directory.Delete(OutputDir & "提取的音频集/", True)
                On Error Resume Next : IO.Directory.CreateDirectory(OutputDir & "提取的音频集/")
            End If
            If ChDrawVideos.Checked And Not ChMamalDrawByAdobe.Checked Then
                On Error Resume Next : IO.Directory.Delete(OutputDir & "提取的视频集/", True)
                On Error Resume Next : IO.Directory.CreateDirectory(OutputDir & "提取的视频集/")
            End If
            If ChDrawPics.Checked And Not ChMamalDrawByAdobe.Checked Then
                On Error Resume Next : IO.Directory.Delete(OutputDir & "提取的图片集/", True)
                On Error Resume Next : IO.Directory.CreateDirectory(OutputDir & "提取的图片集/")
            End If

            ' The document is decrypted before any pages or embedded files are read. A file that
            ' does not open is passed over, its status cell saying why.
            On Error Resume Next
            ' This On Error Resume Next also clears Err, so the check below sees only the result
            ' of opening this file.
            Doc1 = New Document(SRC)
            If Err.Number <> 0 Then PageGrid.Rows(N).Cells(8).Value = Err.Description : Continue For
            ' Decryption comes before any page or embedded file is read.
            Doc1.Decrypt()

            ' The page count is stored in cell 4 and read back later for the media pass.
            Pgs = Doc1.Pages.Count : PageGrid.Rows(N).Cells(4).Value = Pgs

            ' Data mode: text is read page by page through FindOrExtractFromParagraph, and nothing
            ' is written until after the loop.
            If ChDrawData.Checked Then
                Dim EA As Document = New Document

                ' The progress bar shows the share of rows reached, e.g. the 2nd of 4 rows gives
                ' 50.
                PrintProgressBar.Value = (N + 1) / PageGrid.Rows.Count * 100
                ' For the first row N - 1 is -1. The resulting error is skipped, and the current
                ' row is still selected and scrolled into view.
                On Error Resume Next : PageGrid.Rows(N - 1).Selected = False : PageGrid.Rows(N).Selected = True : PageGrid.FirstDisplayedScrollingRowIndex = N

                ' Lets the window repaint and handle clicks, which is how Abort can be set during
                ' a run.
                Application.DoEvents()

                Dim Da As String = ""

                数据提取行 = 数据提取行 & "文件名=" & SRC & vbCrLf

                ' Each page is copied into a fresh one-page document, so the search sees a single
                ' page along with its real page number ki. Da is appended to the output after all
                ' pages are done and then cleared.
                If ChEachPage.Checked Then
                    For ki As Integer = 1 To Pgs
                        EA = New Document : EA.Pages.Add(Doc1.Pages(ki))
                        FindOrExtractFromParagraph(EA, ki, AnnotFilter, Da)
                        EA.Dispose() : EA = Nothing
                        Application.DoEvents()
                    Next
                    数据提取行 = 数据提取行 & Da & vbCrLf : Da = ""
                Else
                    ' Index 0 takes the first page and 1 the last. Index 2 takes the
                    ' second-to-last and 3 the second, either falling back to page 1 when there is
                    ' only one page. Any other entry is read as a number typed into the box.
                    Select Case CmbPageData.SelectedIndex
                        Case 0 : EA.Pages.Add(Doc1.Pages(1))
                        Case 1 : EA.Pages.Add(Doc1.Pages(Pgs))
                        Case 2
                            If Pgs = 1 Then EA.Pages.Add(Doc1.Pages(1)) Else EA.Pages.Add(Doc1.Pages(Pgs - 1))
                        Case 3
                            If Pgs = 1 Then EA.Pages.Add(Doc1.Pages(Pgs)) Else EA.Pages.Add(Doc1.Pages(2))
                        Case Else
                            ' The box text is compared with 0 through implicit conversion. A
                            ' negative entry counts back from the end: "-2" on a 10-page file
                            ' gives page 8, and results below 1 become 1.
                            If CmbPageData.Text < 0 Then
                                PageData = -Val(CmbPageData.Text) : PageData = Pgs - PageData
                                If PageData < 1 Then PageData = 1
                                EA.Pages.Add(Doc1.Pages(PageData))
                            Else
                                ' A positive entry is clamped into 1 to Pgs, e.g. "15" on a
                                ' 10-page file gives page 10.
                                PageData = Val(CmbPageData.Text)
                                If PageData > Pgs Then PageData = Pgs
                                If PageData < 1 Then PageData = 1
                                EA.Pages.Add(Doc1.Pages(PageData))
                            End If
                    End Select
                    ' The preset cases do not set PageData in this branch, so a value still at 0
                    ' is raised to 1 before being passed as the page number.
                    If PageData = 0 Then PageData = 1
                    FindOrExtractFromParagraph(EA, PageData, AnnotFilter, Da)
                    数据提取行 = 数据提取行 & Da & vbCrLf : Da = ""

                    ' Moves straight to the next document once the chosen page has been searched.
                    Continue For '仅提取指定Pdf页码的数据
                End If
            Else
                ' Manual mode opens the PDF in Acrobat and watches the user's local Temp folder
                ' for A*.mp3 files written while clips play. Each new file is copied out as the
                ' next numbered track.
                If ChMamalDrawByAdobe.Checked Then
                    ListBox1.Items.Clear() : PrintProgressBar.Value = (N + 1) / PageGrid.Rows.Count * 100

                    On Error Resume Next : PageGrid.Rows(N - 1).Selected = False : PageGrid.Rows(N).Selected = True : PageGrid.FirstDisplayedScrollingRowIndex = N

                    Application.DoEvents()

                    Dim 打开Pdf = New Process : 打开Pdf.StartInfo.WindowStyle = ProcessWindowStyle.Normal

                    打开Pdf.StartInfo.CreateNoWindow = False : 打开Pdf.StartInfo.Arguments = """" & SRC & """" : 打开Pdf.StartInfo.FileName = AdobeAppPath & "\Acrobat.exe"
                    Dim F2 As String = "", SD As String = ""

                    ' The folder is found through the LocalApplicationData special folder with
                    ' "\Temp" appended.
                    SD = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Temp"
                    TP = ""

                    ' TP records every file name already seen, one per CRLF line. Files already
                    ' present are noted and deleted before Acrobat starts, so only files from this
                    ' session are taken.
                    AF = ".mp3" : F2 = Dir(SD & "\A*.mp3")

                    If F2 <> "" Then
                        Do
                            TP = TP & F2 & vbCrLf : On Error Resume Next : Kill(SD & "\" & F2) : F2 = Dir()
                        Loop While F2 <> ""
                    End If
                    ' The menu item's Visible state is polled as the signal to keep capturing.
                    ' Once it becomes False, both loops stop.
                    MenuNextFile.Visible = True
                    打开Pdf.Start()
                    Do
                        ' The inner loop waits until an A*.mp3 appears that TP does not yet list.
                        ' It also stops when Acrobat exits, capture is ended or Abort is set.
                        Do
                            ' The first A*.mp3 not yet taken, as earlier ones may still be there.
                            F2 = Dir(SD & "\A*.mp3")
                            ' InStr returns a position, and any nonzero position counts as True,
                            ' so names already in TP are skipped.
                            Do While F2 <> "" AndAlso InStr(TP, F2)
                                F2 = Dir()
                            Loop
                            Application.DoEvents()
                            '等待Acrobat播放时生成新的音频文件
                        Loop While ((F2 = "") Or (InStr(TP, F2) And (F2 <> ""))) And Not 打开Pdf.HasExited And MenuNextFile.Visible And Not GetPrintingInfos.Abort

                        ' The name goes into TP so the same file is not copied twice.
                        If F2 <> "" Then TP = TP & F2 & vbCrLf
                        If F2 <> "" Then
                            ' Tracks are numbered from 0001 in the order they appear, e.g. the
                            ' third file becomes 0003.mp3.
                            F1 = OutputDir & "提取的音频集/" & Format(CN6 + 1, "0000") & AF

                            FileCopy(SD & "\" & F2, F1) : CN6 += 1

                            ListBox1.Items.Add(F1)
                            MenuDel.Visible = True
                            MenuNextFile.Visible = True

                            ListBox1.SelectedIndex = ListBox1.Items.Count - 1
                            PageGrid.Rows(N).Cells(8).Value = "已手动提取：" & CN6
                        End If
                        Application.DoEvents()
                    Loop Until GetPrintingInfos.Abort Or Not MenuNextFile.Visible Or 打开Pdf.HasExited

                    ' Acrobat is closed when capture ends. If it has already exited, the error is
                    ' skipped.
                    On Error Resume Next : 打开Pdf.Kill()

                    ' Cell 6 gets "mp3|" plus the last path copied, or the previous F1 if nothing
                    ' was copied.
                    PageGrid.Rows(N).Cells(6).Value = "mp3|" & F1
                    ' Tag 1 marks that there are tracks to merge.
                    If Not ListBox1.Items.Count = 0 Then MenuOpMergerMedia.Tag = 1
                Else
                    ' Image pass: an ImagePlacementAbsorber collects every image placement on each
                    ' page, and each one is saved as a file.
                    If ChDrawPics.Checked Then
                        '提取Pdf文档中的图片：
                        For Each Pg In Doc1.Pages

                            ' CN7 is the 1-based page number used in file names. WiC and HgC give
                            ' the page size used for position percentages.
                            CX1 = 0 : WiC = Pg.PageInfo.Width : HgC = Pg.PageInfo.Height : CN7 += 1

                            Dim IA As New ImagePlacementAbsorber
                            ' WD4 totals placements found and is lowered again for each image the
                            ' filters remove.
                            Pg.Accept(IA) : Ci = IA.ImagePlacements.Count : WD4 += Ci

                            ' Naming mode 1 numbers images across the whole document. The other
                            ' modes restart at 1 on each page.
                            If CmbDrawRenameMode.SelectedIndex <> 1 Then M = 0

                            For Each Img In IA.ImagePlacements
                                CX1 += 1

                                ImgC = Img.Image.Width * Img.Image.Height
                                ImgL = Img.Rectangle.LLX : Imgd = Img.Rectangle.LLY : ImgW = Img.Rectangle.URX - Img.Rectangle.LLX : ImgH = Img.Rectangle.URY - Img.Rectangle.LLY

                                ' XQ is the left edge as a percent of page width. YQ is the bottom
                                ' edge's distance from the top as a percent of height. For
                                ' example, LLY 150 on a 600-high page gives (600-150)/600*100 =
                                ' 75. Assigning to Integer rounds both values.
                                XQ = ImgL / WiC * 100 : YQ = (HgC - Imgd) / HgC * 100

                                ' Mode 0 names by page and index, mode 1 by a running index, and
                                ' mode 2 adds the (YQ%,XQ%) position. The extension is taken from
                                ' the image-type box.
                                Select Case CmbDrawRenameMode.SelectedIndex
                                    Case 0 '按页码和页内序号命名
                                        F1 = OutputDir & "提取的图片集/第" & CN7 & "页的第" & Format(M + 1, "0000") & "." & CmbDrawAsImgType.Text
                                    Case 1 '按序号命名
                                        F1 = OutputDir & "提取的图片集/" & Format(M + 1, "0000") & "." & CmbDrawAsImgType.Text
                                    Case 2 '按页码、序号和页面位置命名
                                        F1 = OutputDir & "提取的图片集/第" & CN7 & "页_" & Format(M + 1, "0000") & "_(" & YQ & "%," & XQ & "%)." & CmbDrawAsImgType.Text
                                End Select

                                ' FileMode.Create overwrites a file of the same name.
                                Dim FS As FileStream = New FileStream(F1, FileMode.Create) : Img.Save(FS)
                                ' Error 61 from Close means the disk is full. The user is asked to
                                ' free space, and any answer other than Cancel repeats the Close.
                                ' The loop also ends when Abort is set.
                                Do
                                    On Error Resume Next : FS.Close()
                                    If Err.Number = 61 Then
                                        ResultCode = MsgBox(F1.Substring(0, 1) & "盘空间不足，请释放磁盘空间后重试保存！", vbOKCancel Or vbYesNo Or vbCritical Or vbQuestion, "消息")
                                        If ResultCode = vbCancel Then Exit Do
                                    End If
                                Loop Until Not Err.Number = 61 Or GetPrintingInfos.Abort

                                FS.Dispose() : FS = Nothing

                                ' Counted as saved before filtering. Each filter removal below
                                ' undoes this and lowers M, so the next image reuses the freed
                                ' number.
                                N2 += 1 : M += 1

                                ' Both filters reopen the saved file from disk, so they act only
                                ' on images that were actually written.
                                If ChFilterSmallmg.Checked Or ChFilterQRCode.Checked Then
                                    If Dir(F1, vbNormal) <> "" Then
                                        If ChFilterSmallmg.Checked Then
                                            '过滤小图和细长条图片：
                                            BD = New Bitmap(F1)

                                            BmW = BD.Width : BmH = BD.Height

                                            ' An image is treated as small when both sides are at
                                            ' most 40 px. It counts as a strip when one side is at
                                            ' least 6 times the other, e.g. 300×40 gives 7.5.
                                            If (BmW <= 40 And BmH <= 40) Or (BmW / BmH >= 6) Or (BmH / BmW >= 6) Then
                                                BD.Dispose() : BD = Nothing

                                                On Error Resume Next : Kill(F1) : N3 += 1 : M -= 1 : N2 -= 1 : WD4 -= 1
                                            Else '过滤二维码图片：
                                                If ChFilterQRCode.Checked Then
                                                    QHT = ""

                                                    ' Any decoded text counts as a QR code, and the file
                                                    ' is deleted. If decoding raises an error the
                                                    ' assignment is skipped, QHT stays "" and the image
                                                    ' is kept.
                                                    QHT = New ThoughtWorks.QRCode.Codec.QRCodeDecoder().decode(New ThoughtWorks.QRCode.Codec.Data.QRCodeBitmapImage(BD), System.Text.Encoding.UTF8)
                                                    BD.Dispose() : BD = Nothing

                                                    If Not QHT = "" Then
                                                        On Error Resume Next : Kill(F1) : N3 += 1 : M -= 1 : N2 -= 1 : WD4 -= 1
                                                    End If
                                                Else
                                                    BD.Dispose() : BD = Nothing
                                                End If
                                            End If
                                        Else
                                            ' Same QR test for the case where only the QR filter
                                            ' is ticked.
                                            If ChFilterQRCode.Checked Then
                                                QHT = ""
                                                BD = New Bitmap(F1)

                                                QHT = New ThoughtWorks.QRCode.Codec.QRCodeDecoder().decode(New ThoughtWorks.QRCode.Codec.Data.QRCodeBitmapImage(BD), System.Text.Encoding.UTF8)
                                                BD.Dispose() : BD = Nothing

                                                If Not QHT = "" Then
                                                    On Error Resume Next : Kill(F1) : N3 += 1 : M -= 1 : N2 -= 1 : WD4 -= 1
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' The status text combines the audio, video and image counts
                                    ' shown as saved/found. The filtered count is added when a
                                    ' filter is on.
                                    If ChDrawAudios.Checked Then
                                        OutMsg = "已提取：音频=" & CN5 & "/" & AF_ & "；"
                                    End If
                                    If ChDrawVideos.Checked Then
                                        OutMsg = OutMsg & "已提取：视频=" & CN2 & "/" & VF_ & "；"
                                    End If
                                    OutMsg = OutMsg & "已提取：图片=" & N2 & "/" & WD4 & "；已过滤" & N3
                                Else
                                    If ChDrawAudios.Checked Then
                                        OutMsg = "已提取：音频=" & CN5 & "/" & AF_ & "；"
                                    End If
                                    If ChDrawVideos.Checked Then
                                        OutMsg = OutMsg & "已提取：视频=" & CN2 & "/" & VF_ & "；"
                                    End If
                                    OutMsg = OutMsg & "已提取：图片=" & N2 & "/" & WD4
                                End If

                                ' The page position, e.g. "第3/10页", is added and OutMsg is cleared
                                ' for the next build.
                                PageGrid.Rows(N).Cells(8).Value = OutMsg & "；第" & CN7 & "/" & Pgs & "页" : OutMsg = ""
                                ' Unvalidated runs leave the page once more than half its
                                ' placements are done, e.g. after the 3rd of 5.
                                If GetPrintingInfos.Abort Or (CX1 > Ci / 2 And Not 通用.IsValidated) Then Exit For

                                Application.DoEvents()
                            Next
                            If GetPrintingInfos.Abort Then Exit For
                            Application.DoEvents()
                        Next
                    End If

#Disable Warning BC42016 ' 从类型 Object 到 Integer 的转换为隐式转换。
                    ' The page count is read back from cell 4 and recomputed if it is 0.
                    N4 = PageGrid.Rows(N).Cells(4).Value

                    If N4 = 0 Then
                        N4 = Doc1.Pages.Count : PageGrid.Rows(N).Cells(4).Value = N4
                    End If
#Enable Warning BC42016 ' 从类型 Object 到 Integer 的转换为隐式转换。

                    PrintProgressBar.Value = (N + 1) / PageGrid.Rows.Count * 100

                    On Error Resume Next : PageGrid.Rows(N - 1).Selected = False : PageGrid.Rows(N).Selected = True : PageGrid.FirstDisplayedScrollingRowIndex = N

                    ' Documents without audio or video ticked skip the annotation pass.
                    Application.DoEvents() : If Not (ChDrawVideos.Checked Or ChDrawAudios.Checked) Then Continue For

                    For PageData = 1 To N4 : If GetPrintingInfos.Abort Then Exit For
                        Application.DoEvents()

                        ' In a single-line If every statement after Then is conditional, so all
                        ' three counters restart per page only outside mode 1.
                        If CmbDrawRenameMode.SelectedIndex <> 1 Then M = 0 : CN6 = 0 : CN4 = 0

                        Dim Doc2 As Document = New Document

                        ' The page is copied into Doc2, so the annotations and page size below
                        ' come from Doc2.Pages(1).
                        Doc2.Pages.Add(Doc1.Pages(PageData))

                        If ChDrawVideos.Checked Or ChDrawAudios.Checked Then '提取Pdf文档中的视频音频：
                            ' Ci starts at the annotation count and drops for each non-media
                            ' annotation. The half-limit below is therefore measured against media
                            ' annotations only.
                            CX1 = 0 : Ci = Doc2.Pages(1).Annotations.Count
                            For Each ANC In Doc2.Pages(1).Annotations
                                Cf = False : Mf = False

                                ' FileAttachment and RichMedia annotations are handled as video.
                                ' Screen annotations are handled as audio. All other types are
                                ' ignored.
                                If ANC.AnnotationType = AnnotationType.FileAttachment Or ANC.AnnotationType = AnnotationType.RichMedia Then '这里仅提取常用的内嵌媒体对象
                                    Cf = True : VF_ += 1
                                Else
                                    If ANC.AnnotationType = AnnotationType.Screen Then
                                        Mf = True : AF_ += 1
                                    Else
                                        Ci -= 1
                                    End If
                                End If
                                If Cf Or Mf Then
                                    CX1 += 1

                                    ' The extension comes from the annotation's Name, e.g.
                                    ' "clip.mp4" gives ".mp4".
                                    ANNX = IO.Path.GetExtension(ANC.Name)

                                    ' For a media annotation, every embedded file of the whole
                                    ' document is read and written. Each one is saved under the
                                    ' name built for this annotation.
                                    For Each EF_ As FileSpecification In Doc1.EmbeddedFiles
                                        VMd = EF_.MIMEType : Nw = EF_.Name : Ms = EF_.Description
                                        If Not EF_.Params Is Nothing Then StC = EF_.Params.Size

                                        ' The buffer is sized to the stream length, and the whole
                                        ' content is read in one call.
                                        Dim R1(EF_.Contents.Length - 1) As Byte : EF_.Contents.Read(R1, 0, R1.Length)

                                        If Cf Then
                                            ' Only the first video fills cell 5, storing the
                                            ' extension without its dot, then "|" and the output
                                            ' folder.
                                            If PageGrid.Rows(N).Cells(5).Value = "" Then PageGrid.Rows(N).Cells(5).Value = Mid(ANNX, 2) & "|" & OutputDir
                                            Select Case CmbDrawRenameMode.SelectedIndex
                                                Case 0 : F1 = OutputDir & "提取的视频集/" & IO.Path.GetFileName(ANC.Name)
                                                Case 1 : F1 = OutputDir & "提取的视频集/" & Format(CN4 + 1, "0000") & ANNX
                                                Case 2
                                                    WiC = Doc2.Pages(1).PageInfo.Width : HgC = Doc2.Pages(1).PageInfo.Height

                                                    ' Same position percentages as for images, taken
                                                    ' from the annotation rectangle.
                                                    XQ = ANC.Rect.LLX / WiC * 100 : YQ = (HgC - ANC.Rect.LLY) / HgC * 100
                                                    F1 = OutputDir & "提取的视频集/第" & PageData & "页_" & Format(CN4 + 1, "0000") & "(" & YQ & "%," & XQ & "%)" & ANNX
                                            End Select
                                        Else
                                            ' Cell 6 is filled in the same way by the first audio
                                            ' file.
                                            If PageGrid.Rows(N).Cells(6).Value = "" Then PageGrid.Rows(N).Cells(6).Value = Mid(ANNX, 2) & "|" & OutputDir

                                            Select Case CmbDrawRenameMode.SelectedIndex
                                                Case 0 : F1 = OutputDir & "提取的音频集/" & IO.Path.GetFileName(ANC.Name)
                                                Case 1 : F1 = OutputDir & "提取的音频集/" & Format(CN6 + 1, "0000") & ANNX
                                                Case 2
                                                    WiC = Doc2.Pages(1).PageInfo.Width : HgC = Doc2.Pages(1).PageInfo.Height

                                                    XQ = ANC.Rect.LLX / WiC * 100 : YQ = (HgC - ANC.Rect.LLY) / HgC * 100
                                                    F1 = OutputDir & "提取的音频集/第" & PageData & "页_" & Format(CN6 + 1, "0000") & "(" & YQ & "%," & XQ & "%)" & ANNX
                                            End Select
                                        End If

                                        Dim FS As FileStream = New FileStream(F1, FileMode.Create)

                                        ' Write errors are skipped, and the Close loop below
                                        ' handles a full disk as the image pass does.
                                        On Error Resume Next : FS.Write(R1, 0, R1.Length)
                                        Do
                                            On Error Resume Next : FS.Close()
                                            If Err.Number = 61 Then
                                                ResultCode = MsgBox(F1.Substring(0, 1) & "盘空间不足，请释放空间之后重试保存！", vbOKCancel Or vbYesNo Or vbCritical Or vbQuestion, "消息")
                                                If ResultCode = vbCancel Then Exit Do
                                            End If
                                        Loop Until Not Err.Number = 61 Or GetPrintingInfos.Abort

                                        ' Video raises CN4 and CN2, and audio raises CN6 and CN5.
                                        ' Audio paths are also added to ListBox1 for the merge
                                        ' step.
                                        If Cf Then
                                            CN4 += 1 : CN2 += 1 : VF_ += 1
                                        Else
                                            CN6 += 1 : CN5 += 1 : AF_ += 1
                                            ListBox1.Items.Add(F1) : ListBox1.SelectedIndex = ListBox1.Items.Count - 1
                                        End If

                                        If GetPrintingInfos.Abort Then Exit For

                                        If ChDrawAudios.Checked Then
                                            OutMsg = "已提取：音频=" & CN5 & "/" & AF_ & "；"
                                        End If
                                        If ChDrawVideos.Checked Then
                                            OutMsg = OutMsg & "已提取：视频=" & CN2 & "/" & VF_ & "；"
                                        End If
                                        If ChDrawPics.Checked Then
                                            If ChFilterSmallmg.Checked Or ChFilterQRCode.Checked Then
                                                OutMsg = OutMsg & "已提取：图片=" & N2 & "/" & WD4 & "；已过滤" & N3
                                            Else
                                                OutMsg = OutMsg & "已提取：图片=" & N2 & "/" & WD4
                                            End If
                                        End If

                                        PageGrid.Rows(N).Cells(8).Value = OutMsg & "；第" & PageData & "/" & Pgs & "页"
                                        OutMsg = ""
                                        Application.DoEvents()
                                    Next

                                End If

                                ' With audio ticked, media annotations are also saved from their
                                ' own content. RichMedia content is copied through a MemoryStream
                                ' into a file opened with CreateNew.
                                If ChDrawAudios.Checked And (Cf Or Mf) Then
                                    If TypeOf ANC Is RichMediaAnnotation Then
                                        Dim RMA As RichMediaAnnotation = ANC
                                        Dim RRect As Aspose.Pdf.Rectangle = RMA.Rect

                                        ANNX = IO.Path.GetExtension(ANC.Name)
                                        If PageGrid.Rows(N).Cells(6).Value = "" Then PageGrid.Rows(N).Cells(6).Value = Mid(ANNX, 2) & "|" & OutputDir

                                        Select Case CmbDrawRenameMode.SelectedIndex
                                            Case 0 : F1 = OutputDir & "提取的音频集/" & IO.Path.GetFileName(ANC.Name)
                                            Case 1 : F1 = OutputDir & "提取的音频集/" & Format(CN6 + 1, "0000") & ANNX
                                            Case 2
                                                WiC = Doc2.Pages(1).PageInfo.Width : HgC = Doc2.Pages(1).PageInfo.Height

                                                XQ = RRect.LLX / WiC * 100 : YQ = (HgC - RRect.LLY) / HgC * 100
                                                F1 = OutputDir & "提取的音频集/第" & PageData & "页_ " & Format(CN6 + 1, "0000") & "(" & YQ & "%," & XQ & "%)" & ANNX
                                        End Select

                                        Dim RMS As New MemoryStream
                                        RMA.Content.CopyTo(RMS)
                                        Dim RFS As New FileStream(F1, FileMode.CreateNew)
                                        RMS.WriteTo(RFS)
                                        Do
                                            On Error Resume Next : RFS.Close()
                                            If Err.Number = 61 Then
                                                ResultCode = MsgBox(F1.Substring(0, 1) & "盘空间不足，请释放空间之后重试保存！", vbOKCancel Or vbYesNo Or vbCritical Or vbQuestion, "消息")
                                                If ResultCode = vbCancel Then Exit Do
                                            End If
                                        Loop Until Not Err.Number = 61 Or GetPrintingInfos.Abort

                                        AF_ += 1 : CN6 += 1 : CN5 += 1
                                        ListBox1.Items.Add(F1) : ListBox1.SelectedIndex = ListBox1.Items.Count - 1
                                    End If
                                    ' For a Screen annotation the clip is reached through its
                                    ' RenditionAction, then the MediaRendition, then the
                                    ' MediaClipData. The file name and contents come from the
                                    ' clip's data file.
                                    If TypeOf ANC Is ScreenAnnotation Then
                                        Dim SA As ScreenAnnotation = ANC
                                        Dim RA As RenditionAction = SA.Action
                                        Dim MR As MediaRendition = RA.Rendition
                                        Dim MCD As MediaClipData = MR.MediaClip
                                        Dim SRect As Aspose.Pdf.Rectangle = SA.Rect

                                        ANNX = IO.Path.GetExtension(MCD.Data.Name)
                                        If PageGrid.Rows(N).Cells(6).Value = "" Then PageGrid.Rows(N).Cells(6).Value = Mid(ANNX, 2) & "|" & OutputDir

                                        Select Case CmbDrawRenameMode.SelectedIndex
                                            Case 0 : F1 = OutputDir & "提取的音频集/" & IO.Path.GetFileName(MCD.Data.Name)
                                            Case 1 : F1 = OutputDir & "提取的音频集/" & Format(CN6 + 1, "0000") & ANNX
                                            Case 2
                                                WiC = Doc2.Pages(1).PageInfo.Width : HgC = Doc2.Pages(1).PageInfo.Height

                                                XQ = SRect.LLX / WiC * 100 : YQ = (HgC - SRect.LLY) / HgC * 100
                                                ' In this name the X percent comes before the Y
                                                ' percent, the reverse of the other position names.
                                                F1 = OutputDir & "提取的音频集/第" & PageData & "页_" & Format(CN6 + 1, "0000") & "(" & XQ & "%," & YQ & "%)" & ANNX
                                        End Select

                                        Dim SFS As New FileStream(F1, FileMode.CreateNew)
                                        MCD.Data.Contents.CopyTo(SFS)
                                        Do
                                            On Error Resume Next : SFS.Close()
                                            If Err.Number = 61 Then
                                                ResultCode = MsgBox(F1.Substring(0, 1) & "盘空间不足，请释放空间之后重试保存！", vbOKCancel Or vbYesNo Or vbCritical Or vbQuestion, "消息")
                                                If ResultCode = vbCancel Then Exit Do
                                            End If
                                        Loop Until Not Err.Number = 61 Or GetPrintingInfos.Abort

                                        AF_ += 1 : CN6 += 1 : CN5 += 1
                                        ListBox1.Items.Add(F1) : ListBox1.SelectedIndex = ListBox1.Items.Count - 1
                                    End If
                                End If

                                If GetPrintingInfos.Abort Then Exit For
                                If ChDrawAudios.Checked Then
                                    OutMsg = "已提取：音频=" & CN5 & "/" & AF_ & "；"
                                End If
                                If ChDrawVideos.Checked Then
                                    OutMsg = OutMsg & "已提取：视频=" & CN2 & "/" & VF_ & "；"
                                End If
                                If ChDrawPics.Checked Then
                                    If ChFilterSmallmg.Checked Or ChFilterQRCode.Checked Then
                                        OutMsg = OutMsg & "已提取：图片=" & N2 & "/" & WD4 & "；已过滤" & N3
                                    Else
                                        OutMsg = OutMsg & "已提取：图片=" & N2 & "/" & WD4
                                    End If
                                End If

                                PageGrid.Rows(N).Cells(8).Value = OutMsg & "；第" & PageData & "/" & N4 & "页"
                                OutMsg = ""
                                Application.DoEvents()
                                ' Stops the annotation loop for unvalidated runs once more than
                                ' half of this page's media annotations are handled.
                                If GetPrintingInfos.Abort Or (Not 通用.IsValidated And CX1 > Ci / 2) Then Exit For
                            Next

                            ' Per-page numbering restarts only for the kinds that are ticked, and
                            ' not in naming mode 1.
                            If CmbDrawRenameMode.SelectedIndex <> 1 Then
                                If ChDrawAudios.Checked Then CN6 = 0
                                If ChDrawVideos.Checked Then CN4 = 0
                            End If
                        End If

                        ' The same limit also ends the page loop, so an unvalidated run stops the
                        ' document at that page.
                        If GetPrintingInfos.Abort Or (Not 通用.IsValidated And CX1 > Ci / 2) Then Exit For
                        Application.DoEvents()

                    Next
                End If

                ' Merging joins this document's ListBox1 paths in list order. The extension of the
                ' first entry is used for the silence clip and for the merged file.
                If ChDrawAudios.Checked And ChMergeAfter.Checked Then '合并生成的音频集
                    Dim MS_T As String = ""

                    AD = IO.Path.GetExtension(ListBox1.Items(0))

                    Dim MuF_ As String = AppPath & "/MyMute" & AD
                    ' The seconds box is read with Val, so non-numeric text gives "0", which skips
                    ' making the silence clip.
                    Dim MoS_ As String = Val(CmbMuteTime.Text)

                    ' Cuts the first MoS_ seconds of Mute.mp3 into MyMute plus the list's
                    ' extension, overwriting any older copy.
                    TP = "-ss 0 -t " & MoS_ & " -i " & """" & 通用.AppPath & "/Mute.mp3" & """" & " -y -q:a 0 """ & MuF_ & """"

                    Dim MuteX As New Process : MuteX.StartInfo.WindowStyle = ProcessWindowStyle.Hidden : MuteX.StartInfo.Arguments = TP : MuteX.StartInfo.CreateNoWindow = True : MuteX.StartInfo.FileName = 通用.AppPath & "/CutMedia32.exe"

                    If Not MoS_ = "0" Then
                        ' The UI is kept responsive while waiting for the clip to be written.
                        MuteX.Start()
                        Do
                            Application.DoEvents()
                        Loop Until MuteX.HasExited
                    End If

                    ' Builds the concat list, one "file 'path'" line per track. With silence on, a
                    ' MyMute line follows each track: two tracks and 2 s give track1, mute,
                    ' track2, mute.
                    For N4 = 0 To ListBox1.Items.Count - 1
                        MS_T = MS_T & "file '" & ListBox1.Items(N4) & "'" & vbCrLf : If ChInsertMute.Checked And Not MoS_ = "0" Then MS_T = MS_T & "file '" & MuF_ & "'" & vbCrLf
                    Next

                    System.IO.File.WriteAllText(AppPath & "/List.txt", MS_T)
                    ' The merged file's path comes from the folder of the last written file F1.
                    ' The audio-folder suffix is replaced by "(合并的音频)" and the extension is
                    ' appended.
                    AF = IO.Path.GetDirectoryName(F1)

                    AF = Replace(AF, "/提取的音频集", "(合并的音频)") & AD

                    ' Concatenates the listed files with stream copy, without re-encoding, and
                    ' overwrites any earlier merge.
                    TP = "-f concat -safe 0 -i """ & 通用.AppPath & "/List.txt"" -c copy -y -q:a 0 """ & AF & """"

                    MuteX.StartInfo.WindowStyle = ProcessWindowStyle.Hidden : MuteX.StartInfo.Arguments = TP : MuteX.StartInfo.CreateNoWindow = True : MuteX.StartInfo.FileName = 通用.AppPath & "/CutMedia32.exe"

                    ' The status cell is saved in MS_T so the progress text can be added to it
                    ' without piling up.
                    MuteX.Start() : MB = 0 : MS_T = PageGrid.Rows(N).Cells(8).Value
                    Do
                        ' Every 500 ms the output size is shown in MB to two decimals, e.g.
                        ' 3,670,016 bytes gives 3.5.
                        Sleep(500) : On Error Resume Next : MB = Math.Round(FileLen(AF) / 1024 / 1024, 2) : PageGrid.Rows(N).Cells(8).Value = MS_T & "；音频合并中..." & MB & "Mb" : Application.DoEvents()
                    Loop Until MuteX.HasExited

                    MuteX.Dispose() : MuteX = Nothing : PageGrid.Rows(N).Cells(8).Value = MS_T & "；音频合并Ok:" & MB & "Mb" : MS_T = ""

                    ' The track folder is removed only after the merge process has exited.
                    If ChMergeAndDel.Checked Then
                        On Error Resume Next : IO.Directory.Delete(OutputDir & "提取的音频集", True)
                    End If
                End If

                ' N is raised before leaving so that the N -= 1 after the loop points back at this
                ' row. A full run ends the For with N equal to the row count, so for 5 rows N
                ' becomes 4.
                If GetPrintingInfos.Abort Then N += 1 : Exit For

                Application.DoEvents()
            End If
        Next : N -= 1

        If ChDrawData.Checked Then
            ' The timestamp uses a full-width colon, and numbers are not zero-padded, e.g. 9 hours
            ' 5 minutes gives "9：5".
            F1 = Year(Now) & "-" & Month(Now) & "-" & DateAndTime.Day(Now) & " " & Hour(Now) & "：" & Minute(Now)

            数据输出目录 = TOutputDir.Text & "/我的提取(" & F1 & ").xls"

            F1 = TOutputDir.Text & "/我的提取(" & F1 & ").txt"
            ' All collected data is written once, in the system's default ANSI encoding.
            On Error Resume Next : IO.File.WriteAllText(F1, 数据提取行, System.Text.Encoding.Default)

            If ChSaveAsXls.Checked Then

                ' Only the name changes: Excel opens the tab-separated text as an .xls. If renaming
                ' fails, F1 keeps the .txt path.
                On Error Resume Next : Rename(F1, 数据输出目录)

                If Err.Number = 0 Then F1 = 数据输出目录
            End If

            ResultCode = MsgBox("Pdf文件元素提取完毕！可以用Excel打开，并以Tab制表符为分隔符，将提取的数据直接转换为Excel表格。" & vbCrLf & "要打开输出目录吗？", vbYesNo Or vbInformation, "消息")
        Else
            ResultCode = MsgBox("Pdf文件元素提取完毕！" & vbCrLf & "要打开输出目录吗？", vbYesNo Or vbInformation, "消息")
        End If

        ' Which location is opened depends on the mode and on whether a merged file replaced the
        ' track folders.
        If ResultCode = vbYes Then
            If ChDrawData.Checked Then
                ' Explorer's /select switch opens the folder with the file highlighted.
                Shell("explorer.exe /select," & F1, AppWinStyle.NormalFocus)
            ElseIf WithData > 1 Then
                ' Src_dir is the folder named after the document of row N beside its source, which
                ' is where output goes when saving in the same folder.
                Src_dir = PageGrid.Rows(N).Cells(3).Value & "/" & PageGrid.Rows(N).Cells(1).Value
                If ChDrawAudios.Checked And ChMergeAfter.Checked And ChMergeAndDel.Checked Then
                    If ChSaveInSameFold.Checked Then
                        ' AF still holds the merged file path from the last document merged.
                        Shell("explorer.exe /select," & AF, AppWinStyle.NormalFocus)
                    Else
                        Call OpenFolder(TOutputDir.Text, False, False)
                    End If
                Else
                    Call OpenFolder(Src_dir, False, False)
                End If
            Else
                If ChDrawAudios.Checked And ChMergeAfter.Checked And ChMergeAndDel.Checked Then
                    If ChSaveInSameFold.Checked Then
                        Shell("explorer.exe /select," & AF, AppWinStyle.NormalFocus)
                    Else
                        Call OpenFolder(TOutputDir.Text, False, False)
                    End If
                Else
                    ' F1 is the last file written. If it no longer exists, for example because a
                    ' filter or folder deletion removed it, a folder is opened instead.
                    If Dir(F1, vbNormal) = "" Then
                        If ChSaveAs.Checked Then
                            Call OpenFolder(TOutputDir.Text, False, False)
                        Else
                            ' Falls back to the source folder of the grid's current row.
                            Call OpenFolder(PageGrid.Rows(PageGrid.CurrentRow.Index).Cells(3).Value, False, False)
                        End If
                    Else
                        Shell("explorer.exe /select," & F1, AppWinStyle.NormalFocus)
                    End If
                End If
            End If
        End If
        ' The selection and scroll position return to the first row.
        PageGrid.Rows(PageGrid.Rows.Count - 1).Selected = False : PageGrid.Rows(0).Selected = True : PageGrid.FirstDisplayedScrollingRowIndex = 0

        ' The QR filter is unticked after each run, so it has to be chosen again each time.
        PrintProgressBar.Value = 0 : ChFilterQRCode.Checked = False
        ' The merge menu is offered only when media was extracted and the track folders were kept.
        MenuOpMergerMedia.Visible = (ChDrawAudios.Checked Or ChDrawVideos.Checked) And Not ChMergeAndDel.Checked
        If Not ChMergeAndDel.Checked Then
            If ChDrawAudios.Checked Or ChDrawVideos.Checked Then
                MenuOpMergerMedia.Tag = 1
            Else
                MenuOpMergerMedia.Tag = 0
            End If
        End If

        ' Besides restoring the controls, the manual-capture and delete menu items are hidden
        ' again.
        SetControlsState(False) : ChSaveAs.Enabled = True : MenuNextFile.Visible = False : MenuDel.Visible = False
        If ChDrawAudios.Checked And ChMergeAfter.Checked Then
            ' Deletes the .exe copy made at the start, so it exists only during merging runs.
            On Error Resume Next : Kill(通用.AppPath & "/CutMedia32.exe")
        End If
    End Sub

End Class
