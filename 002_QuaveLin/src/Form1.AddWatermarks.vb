' Runs the watermark batch for every PDF listed in PageGrid, using Aspose.Pdf. Each document is
' opened and then either stamped with text or image watermarks on the chosen pages, or has
' existing watermark annotations, stamps, images or text removed from those pages. The file is
' then saved over itself or into the output folder. A chain of form checks must pass first, and
' each failed check returns early after sending the user to the control at fault. TextStamp and
' ImageStamp live outside the file loop, and IsValidated and GetPrintingInfos.Abort can cut the
' run short. SetControlsState(True) opens the run and SetControlsState(False) closes it.
Imports System.IO
Imports Aspose.Pdf.Annotations

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Handler for the watermark button, which both adds and removes watermarks depending on
    ''' RPdfWaterAdd. Every check before SetControlsState(True) ends the handler with Exit Sub, so a
    ''' failed check leaves no file touched and the controls unlocked.
    ''' </summary>
    Private Sub CmdAddWater_Click(sender As Object, e As EventArgs) Handles CmdAddWater.Click
        ' PdfPages holds the document being edited for the current grid row. It is replaced when a
        ' file is opened and again after each paired-variant save.
        Dim PdfPages As Aspose.Pdf.Document
        Dim TempPages As Aspose.Pdf.Document
        ' Both stamps are declared outside the file loop, so a stamp built for one file is still
        ' set for later files. Modes 0 (fixed text), 1 and 4 only build a stamp while it is
        ' Nothing, so later files reuse the first stamp's settings.
        Dim TextStamp As Aspose.Pdf.TextStamp
        Dim ImageStamp As Aspose.Pdf.ImageStamp
        Dim PdfPath, PdfDemoPath As String
        ' Counts pages stamped across the whole run. The unvalidated limit at the end of each
        ' paired pass reads it.
        Dim tPageCount As Integer = 0
        ' Index of the paired watermark entry being applied. It runs from pTo to PDZ, so it takes
        ' a single pass (0 to 0) outside the model modes.
        Dim PageCountCount As Integer = 0
        ' Next free slot in the fragment buffer used by the text-removal mode. It is set back to 0
        ' after each match.
        Dim FragIndex As Integer
        ' Read position in CmbPdfPairedWater for modes 5 and 6. It is reset to 0 per file and
        ' advanced once per paired pass.
        Dim i As Integer
        ' Set to True by mode 4, which applies both a text and an image stamp. From then on the
        ' image is placed by the second position combo instead of the first, and nothing in this
        ' method sets it back to False.
        Dim IsGM As Boolean = False
        ' Footprint of the image stamp after fitting to the page and, when rotated, the bounding
        ' box of the rotation. All image placement arithmetic uses this rather than the stamp's
        ' own size.
        Dim pwh As New Size
        ' Per-file output subfolder for the model modes: the output directory plus the PDF's base
        ' name.
        Dim FilePath As String = ""
        Dim FileType As String

        ' An empty list makes the file chooser open straight away instead of running.
        If PageGrid.Rows.Count = 0 Then
            MsgBox("请先添加待处理的Pdf文档入列表！", MsgBoxStyle.Critical, "消息")
            MenuSubAddFiles_Click(sender, e)
            Exit Sub

        End If
        ' Dir returns an empty string when the folder is missing. The folder only has to exist
        ' when results are written to a separate output folder rather than over the source files.
        If Dir(TOutputDir.Text, vbDirectory) = "" And ChSaveAs.Checked Then
            MsgBox("请先指定处理后的输出保存目录！", MsgBoxStyle.Critical, "消息")
            TOutputDir_DoubleClick(sender, e)
            Exit Sub

        End If
        If RPdfWaterAdd.Checked Then ' 添加水印
            ' The combo's Tag holds its placeholder text, so text equal to the Tag means no
            ' watermark text was chosen while the combo is enabled.
            If CmbWaterText.Text = CmbWaterText.Tag And CmbWaterText.Enabled Then
                MsgBox("请指定文字水印的内容！", MsgBoxStyle.Critical, "消息")
                TDelWaterText.SelectAll()
                TDelWaterText.Focus()
                Exit Sub
            End If
            ' Modes 2, 3, 5 and 6 draw their watermarks from the paired list, so that list must
            ' not be empty. Modes 1 and 7 are image-only and need no text. The remaining modes
            ' take their text from TDelWaterText.
            Select Case CmbPdfWaters.SelectedIndex
                Case 2, 3, 5, 6
                    If CmbPdfPairedWater.Items.Count = 0 Then
                        MsgBox("请先添加待配对的水印图片文件或文字行入列表！", MsgBoxStyle.Critical, "消息")
                        FileOpen.FileName = ""
                        CmdWaterAdd_Click(sender, e)
                        Exit Sub

                    End If
                Case 1, 7
                Case Else
                    If TDelWaterText.Text.Trim = TDelWaterText.Tag Then
                        MsgBox("请先指定文字水印的文本内容！", MsgBoxStyle.Critical, "消息")
                        TDelWaterText.SelectAll()
                        TDelWaterText.Focus()
                        Exit Sub
                    End If
            End Select
        End If
        ' Sizes under 40 only ask for confirmation: OK continues with the small size and Cancel
        ' returns to the size box.
        If CmbWaterText.Enabled And NWaterFontSize.Value < 40 Then
            ResultCode = MsgBox("请确认文字水印的字号是否过小，水印文字字号通常在60-200范围为宜！", MsgBoxStyle.Information + MsgBoxStyle.OkCancel, "消息")
            If ResultCode = MsgBoxResult.Cancel Then
                NWaterFontSize.Focus()
                Exit Sub
            End If

        End If
        ' Position index 4 is the centre of the page, the one layout accepted without a prompt.
        ' Answering No resets the first combo to centre and stops, so the user can review the
        ' position before running again.
        If CmbPdfWaterPos.SelectedIndex <> 4 Or (CmbPdfWaterPos2.SelectedIndex <> 4 And CmbPdfWaterPos2.Enabled) Then
            ResultCode = MsgBox("请确认水印的添加位置是否设置正确。", MsgBoxStyle.Information + MsgBoxStyle.YesNo, "消息")
            If ResultCode = MsgBoxResult.No Then
                CmbPdfWaterPos.SelectedIndex = 4
                CmbPdfWaterPos.Focus()
                Exit Sub
            End If
        End If
        ' Page-range index 0 means every page. Any other range asks for confirmation, and
        ' answering No resets the range to all pages.
        If CmbPdfWaterPages.SelectedIndex <> 0 Then
            ResultCode = MsgBox("请确认需要处理的页面范围设置是否正确。", MsgBoxStyle.Information + MsgBoxStyle.YesNo, "消息")
            If ResultCode = MsgBoxResult.No Then
                CmbPdfWaterPages.SelectedIndex = 0
                CmbPdfWaterPages.Focus()
                Exit Sub
            End If
        End If

        ' Mode 3 takes its images from the paired list, so only the other image-enabled modes need
        ' the file named in LPicSY to exist. Dir returns an empty string when it does not.
        If LPicSY.Enabled = True And CmbPdfWaters.SelectedIndex <> 3 Then
            If Dir(LPicSY.Text, FileAttribute.Normal) = "" Then
                MsgBox("请先指定图片水印文件！", MsgBoxStyle.Critical, "消息")
                LPicSY.Focus()
                LPicSY_DoubleClick(sender, e)
                Exit Sub
            End If

        End If
        ' An unvalidated session still runs but is cut short later: at most four files, a few
        ' stamped pages or paired entries, and about half the pages when removing.
        If IsValidated = False Then
            VIPLogin(IsValidated, "请尚未登录VIP会员，将不能完全处理整份Pdf的所有页面！")
        End If
        SetControlsState(True)
        Dim IsModel As Boolean = False
        Dim FileName As String = ""
        ' Modes 5 and 6 are the model modes: each paired entry produces its own copy of the PDF
        ' instead of all entries going into one file.
        If CmbPdfWaters.SelectedIndex = 5 Or CmbPdfWaters.SelectedIndex = 6 Then
            IsModel = True
        End If
        Dim PairedCount As Integer = CmbPdfPairedWater.Items.Count
        Dim pTo As Integer = 0
        ' Upper bound of the paired loop. With 3 paired entries in a model mode, PageCountCount
        ' runs 0, 1, 2 and yields three output files. Other modes force it to 0 for one pass.
        Dim PDZ As Integer = PairedCount - 1
        If IsModel = False Then PDZ = 0 '非模板水印法，只向pdf中添加一个水印，而不是对应到各页！
        ' LWater is hidden and used only to measure text. Its Width and Height after its Text is
        ' set become the text stamp's box, so it must carry the same font name, size and weight as
        ' the stamp.
        LWater.Visible = False
        If ChB.Checked Then
            LWater.Font = New Font(CmbWaterFontname.Text, NWaterFontSize.Value, FontStyle.Bold, GraphicsUnit.Point)
        Else
            LWater.Font = New Font(CmbWaterFontname.Text, NWaterFontSize.Value, FontStyle.Regular, GraphicsUnit.Point)

        End If

        ' One pass per grid row. Cells 1, 2 and 3 give the base name, extension and folder, cell 4
        ' receives the page count and cell 8 the status.
        For i1 = 0 To PageGrid.Rows.Count - 1
            Dim Suc As Boolean
            i = 0
            ' Progress is the share of files started. For example, the 2nd of 4 files gives CInt(2
            ' / 4 * 100) = 50.
            PrintProgressBar.Value = CInt((i1 + 1) / PageGrid.Rows.Count * 100)

            ' From here on a runtime error moves to the next statement instead of ending the
            ' handler, so one bad file or page cannot stop the batch. Only the open and the save
            ' check Err explicitly.
            On Error Resume Next
            PageGrid.Rows(i1 - 1).Selected = False
            PageGrid.Rows(i1).Selected = True
            PageGrid.FirstDisplayedScrollingRowIndex = i1


            ' Cells 3, 1 and 2 hold the folder, base name and extension. For example, "/docs",
            ' "a", "pdf" give "/docs/a.pdf".
            PdfPath = PageGrid.Rows(i1).Cells(3).Value & "/" & PageGrid.Rows(i1).Cells(1).Value & "." & PageGrid.Rows(i1).Cells(2).Value

            ' Clearing Err first makes the check below reflect only the open of this file.
            Err.Clear()
            PdfPages = New Aspose.Pdf.Document(PdfPath)
            ' A file that does not open is passed over, its status cell saying why.
            If Err.Number <> 0 Then PageGrid.Rows(i1).Cells(8).Value = Err.Description : GoTo WaterFileDone
            ' Decrypt is applied before any edit so that encrypted documents can be stamped and
            ' saved.
            PdfPages.Decrypt()

            PageGrid.Rows(i1).Cells(4).Value = PdfPages.Pages.Count
            If RPdfWaterAdd.Checked Then
                ' Suc marks a model-mode file. It switches the status text to include the paired
                ' index and makes each paired pass save its own copy.
                If CmbPdfWaters.SelectedIndex = 5 Or CmbPdfWaters.SelectedIndex = 6 Then
                    Suc = True
                    ' Each source PDF gets a folder named after it in the output directory, and
                    ' the model-mode variants are written there.
                    FilePath = TOutputDir.Text & "/" & PageGrid.Rows(i1).Cells(1).Value
                    On Error Resume Next
                    Directory.CreateDirectory(FilePath)
                    TempPages = PdfPages

                End If
                ' Mode 7 looks for an image in the PDF's own folder with the same base name. Dir
                ' with a wildcard returns one match per call, and the first name whose extension
                ' is in the list wins.
                If CmbPdfWaters.SelectedIndex = 7 Then '图片水印模式
                    FileName = Dir(PageGrid.Rows(i1).Cells(3).Value & "/" & PageGrid.Rows(i1).Cells(1).Value & ".*", FileAttribute.Normal)
                    Do
                        FileType = Path.GetExtension(FileName).ToLower
                        ' The extension is matched by substring against the space-separated list.
                        ' For example, ".png" is found in it, while ".pdf" is not.
                        If ".bmp .png .jpg .jpeg .gif .tif .tiff".Contains(FileType) Then
                            FileName = PageGrid.Rows(i1).Cells(3).Value & "/" & FileName
                            Exit Do
                        End If
                        FileName = Dir()
                        Application.DoEvents()
                    Loop Until FileName = ""
                    ' With no matching image the row is marked failed and control jumps to L8,
                    ' skipping stamping, the save and the unvalidated file limit.
                    If FileName = "" Then
                        PageGrid.Rows(i1).Cells(8).Value = "失败！"
                        GoTo L8
                    End If

                End If
                Dim WaterText As String
                ' Picks the text for this file. Index 1 is the base name, 2 is the current date, 3
                ' the current time, 4 date and time, and 5 the timestamp FileDateTime reports for
                ' the PDF. Month, day and time fields are padded to two digits, so month 3 becomes
                ' "03".
                Select Case CmbWaterText.SelectedIndex
                    Case 1
                        WaterText = PageGrid.Rows(i1).Cells(1).Value ' 文件名作为水印文本
                    Case 2
                        WaterText = Now.Year & "-" & Format(Now.Month, "00") & "-" & Format(Now.Day, "00")
                    Case 3
                        WaterText = Format(Now.Hour, "00") & ":" & Format(Now.Minute, "00") & ":" & Format(Now.Second, "00")
                    Case 4

                        WaterText = Now.Year & "-" & Format(Now.Month, "00") & "-" & Format(Now.Day, "00")
                        WaterText = WaterText & " " & Format(Now.Hour, "00") & ":" & Format(Now.Minute, "00") & ":" & Format(Now.Second, "00")
                    Case 5 ' Pdf文件创建时间
                        Dim FileTime As Date = FileDateTime(PdfPath)
                        WaterText = FileTime.Year & "-" & Format(FileTime.Month, "00") & "-" & Format(FileTime.Day, "00")
                        WaterText = WaterText & " " & Format(FileTime.Hour, "00") & ":" & Format(FileTime.Minute, "00") & ":" & Format(FileTime.Second, "00")
                    Case 6 ' 系列水印文本


                    Case Else
                        ' Fixed text is trimmed and cut to its first 30 characters.
                        WaterText = TDelWaterText.Text.Trim
                        WaterText = WaterText.Substring(0, 30)
                End Select
                For PageCountCount = pTo To PDZ
                    ' Builds the stamp for this pass. Modes 0, 1 and 4 reuse a stamp once built;
                    ' modes 2 and 3 take the entry at the file's row index; modes 5 and 6 take
                    ' entry i and name an output file after it; mode 7 uses the image found for
                    ' this file.
                    Select Case CmbPdfWaters.SelectedIndex
                        Case 0
                            ' A fixed text (index 0) is built once and reused for every file,
                            ' while file names, dates and times are rebuilt each file because they
                            ' change.
                            If TextStamp Is Nothing Or CmbWaterText.SelectedIndex <> 0 Then
                                TextStamp = New Aspose.Pdf.TextStamp(WaterText)
                                TextStamp.TextState.Font = Aspose.Pdf.Text.FontRepository.FindFont(CmbWaterFontname.Text)
                                TextStamp.TextState.FontSize = NWaterFontSize.Value

                                TextStamp.TextState.ForegroundColor = Aspose.Pdf.Color.FromRgb(PicWaterColor.BackColor)
                                ' The opacity control is a percentage, so 35 becomes 0.35.
                                TextStamp.Opacity = CDec(NSYOpacity.Value) / 100
                                TextStamp.RotateAngle = NRotateAngle.Value
                                ' Background places the stamp behind page content. Ticking
                                ' text-only puts the text in front.
                                TextStamp.Background = Not ChSYTextOnly.Checked

                            End If

                        Case 1
                            If ImageStamp Is Nothing Then
                                ImageStamp = New Aspose.Pdf.ImageStamp(LPicSY.Text)
                                ImageStamp.Background = True
                                ImageStamp.Opacity = CDec(NSYOpacity.Value) / 100
                                ImageStamp.RotateAngle = NRotateAngle.Value
                            End If
                        Case 2
                            ' Row i1 of the grid is paired with entry i1 of the list, so the third
                            ' file gets the third entry.
                            TextStamp = New Aspose.Pdf.TextStamp(CmbPdfPairedWater.Items.Item(i1).ToString)
                            TextStamp.TextState.Font = Aspose.Pdf.Text.FontRepository.FindFont(CmbWaterFontname.Text)
                            TextStamp.TextState.FontSize = NWaterFontSize.Value
                            TextStamp.TextState.ForegroundColor = Aspose.Pdf.Color.FromRgb(PicWaterColor.BackColor)
                            TextStamp.Opacity = CDec(NSYOpacity.Value) / 100
                            TextStamp.RotateAngle = NRotateAngle.Value
                            TextStamp.Background = Not ChSYTextOnly.Checked
                        Case 3
                            ImageStamp = New Aspose.Pdf.ImageStamp(CmbPdfPairedWater.Items.Item(i1).ToString)
                            ImageStamp.Background = True
                            ImageStamp.Opacity = CDec(NSYOpacity.Value) / 100
                            ImageStamp.RotateAngle = NRotateAngle.Value
                        Case 4
                            '动态水印
                            If TextStamp Is Nothing Then
                                TextStamp = New Aspose.Pdf.TextStamp(WaterText)
                                TextStamp.TextState.Font = Aspose.Pdf.Text.FontRepository.FindFont(CmbWaterFontname.Text)
                                TextStamp.TextState.FontSize = NWaterFontSize.Value
                                TextStamp.TextState.ForegroundColor = Aspose.Pdf.Color.FromRgb(PicWaterColor.BackColor)
                                TextStamp.Opacity = CDec(NSYOpacity.Value) / 100
                                TextStamp.RotateAngle = NRotateAngle.Value
                                TextStamp.Background = Not ChSYTextOnly.Checked
                            End If
                            If ImageStamp Is Nothing Then
                                ImageStamp = New Aspose.Pdf.ImageStamp(LPicSY.Text)
                                ImageStamp.Background = True
                                ImageStamp.Opacity = CDec(NSYOpacity.Value) / 100
                                ImageStamp.RotateAngle = NRotateAngle.Value
                            End If
                            IsGM = True
                        Case 5
                            ' Each paired pass takes the next entry and writes a copy named after
                            ' it. For example, entry "A" gives FilePath/A.pdf, and i then moves to
                            ' the following entry.
                            TextStamp = New Aspose.Pdf.TextStamp(CmbPdfPairedWater.Items.Item(i).ToString)
                            TextStamp.TextState.Font = Aspose.Pdf.Text.FontRepository.FindFont(CmbWaterFontname.Text)
                            TextStamp.TextState.FontSize = NWaterFontSize.Value
                            TextStamp.TextState.ForegroundColor = Aspose.Pdf.Color.FromRgb(PicWaterColor.BackColor)
                            TextStamp.Opacity = CDec(NSYOpacity.Value) / 100
                            TextStamp.RotateAngle = NRotateAngle.Value
                            TextStamp.Background = Not ChSYTextOnly.Checked
                            PdfDemoPath = FilePath & "/" & CmbPdfPairedWater.Items.Item(i).ToString & ".pdf"
                            i = i + 1
                        Case 6
                            ' The output copy takes the image's base name, so "x/seal.png" gives
                            ' FilePath/seal.pdf.
                            ImageStamp = New Aspose.Pdf.ImageStamp(CmbPdfPairedWater.Items.Item(i).ToString)
                            Dim tfn As String = Path.GetFileNameWithoutExtension(CmbPdfPairedWater.Items.Item(i).ToString)
                            PdfDemoPath = FilePath & "/" & tfn & ".pdf"
                            ImageStamp.Background = True
                            ImageStamp.Opacity = CDec(NSYOpacity.Value) / 100
                            ImageStamp.RotateAngle = NRotateAngle.Value
                            i = i + 1
                        Case 7
                            ImageStamp = New Aspose.Pdf.ImageStamp(FileName)
                            ImageStamp.Background = True
                            ImageStamp.Opacity = CDec(NSYOpacity.Value) / 100
                            ImageStamp.RotateAngle = NRotateAngle.Value

                    End Select
                    Dim IsAdd As Boolean = False
                    ' Page numbers in Aspose.Pdf start at 1, so the loop runs 1 through
                    ' Pages.Count.
                    For i2 = 1 To PdfPages.Pages.Count
                        IsAdd = False
                        ' Page rules: 0 is every page, 1 the first page, 3 the first and last, 4
                        ' even pages, and 5 odd pages. Rule 2 moves the loop counter to the last
                        ' page, so only that page is stamped.
                        Select Case CmbPdfWaterPages.SelectedIndex
                            Case 0
                                IsAdd = True
                            Case 1
                                If i2 = 1 Then IsAdd = True
                            Case 2 ' 单页加
                                i2 = PdfPages.Pages.Count
                                IsAdd = True
                            Case 3 ' 首尾页
                                If i2 = 1 Or i2 = PdfPages.Pages.Count Then IsAdd = True
                            Case 4 ' 偶页
                                If i2 Mod 2 = 0 Then IsAdd = True
                            Case 5 ' 奇页
                                If i2 Mod 2 = 1 Then IsAdd = True
                            Case 6 ' 指定页码范围
                                ' And binds tighter than Or here: the named page is stamped, or
                                ' the last page when the value is 0 or at least the page count.
                                ' With 10 pages, 4 selects page 4, while 0 or 12 selects page 10.
                                If i2 = NPdfWaterPage.Value Or (NPdfWaterPage.Value = 0 Or NPdfWaterPage.Value >= PdfPages.Pages.Count) And i2 = PdfPages.Pages.Count Then IsAdd = True
                        End Select
                        If IsAdd Then
                            Dim CanAdd As Boolean = True
                            LWater.Text = WaterText
                            Dim w, h As Integer
                            ' The hidden label's size for this text is taken as the text stamp's
                            ' box before any fitting.
                            w = LWater.Width
                            h = LWater.Height
                            ' When rotated, the box is replaced by the bounding rectangle
                            ' GetRotateRect returns for that angle, so placement allows for the
                            ' tilted footprint.
                            If NRotateAngle.Value <> 0 Then
                                Dim TB As New Bitmap(w, h)
                                Dim rr As Rectangle = GetRotateRect(w, h, NRotateAngle.Value)
                                w = rr.Width
                                h = rr.Height
                                TB.Dispose()
                                TB = Nothing
                            End If


                            ' Shrinks the text box to fit the page while keeping its ratio. A box
                            ' of 800 by 200 on a page 595 wide gives Dx = 4, W1 = 595 and H1 =
                            ' CInt(148.75) = 149. A height still over the page would then be
                            ' capped and the width recomputed.
                            If Not TextStamp Is Nothing Then
                                Dim Dx As Single = w / h
                                Dim W1 As Integer = w
                                Dim H1 As Integer = h
                                ' Width is fitted first and height second, so a box too large both
                                ' ways ends up limited by whichever side is tighter.
                                If W1 > PdfPages.Pages(i2).PageInfo.Width Then

                                    W1 = PdfPages.Pages(i2).PageInfo.Width
                                    H1 = CInt(W1 / Dx)
                                End If
                                If H1 > PdfPages.Pages(i2).PageInfo.Height Then
                                    H1 = CInt(PdfPages.Pages(i2).PageInfo.Height)
                                    W1 = CInt(H1 * Dx)
                                End If
                                TextStamp.Width = W1
                                TextStamp.Height = H1
                                ' w and h now hold the fitted size, and the position rules below
                                ' use them to offset the text from page edges.
                                w = W1 : h = H1
                            End If

                            If Not ImageStamp Is Nothing Then
                                ' The image stamp is fitted the same way from its own width and
                                ' height, keeping its aspect ratio.
                                Dim Dx As Single = ImageStamp.Width / ImageStamp.Height
                                Dim W1 As Integer = ImageStamp.Width
                                Dim H1 As Integer = ImageStamp.Height

                                If W1 > PdfPages.Pages(i2).PageInfo.Width Then

                                    W1 = PdfPages.Pages(i2).PageInfo.Width
                                    H1 = CInt(W1 / Dx)
                                End If
                                If H1 > PdfPages.Pages(i2).PageInfo.Height Then
                                    H1 = CInt(PdfPages.Pages(i2).PageInfo.Height)
                                    W1 = CInt(H1 * Dx)
                                End If
                                ImageStamp.Width = W1

                                ImageStamp.Height = H1

                                ' pwh takes the fitted size, then the rotated bounding size when
                                ' an angle is set. The image rules below subtract it from page
                                ' edges.
                                pwh.Width = W1 : pwh.Height = H1
                                If NRotateAngle.Value <> 0 Then
                                    Dim TB As New Bitmap(pwh.Width, pwh.Height)
                                    Dim rr As Rectangle = GetRotateRect(pwh.Width, pwh.Height, NRotateAngle.Value)
                                    pwh.Width = rr.Width
                                    pwh.Height = rr.Height
                                    TB.Dispose()
                                    TB = Nothing
                                End If

                            End If

                            ' Positions 0 to 8 form a 3 by 3 grid running from top-left to
                            ' bottom-right. PDF coordinates rise from the bottom edge, so top rows
                            ' use Height minus the box height and bottom rows use 0. Centring 200
                            ' units on a page 595 wide gives XIndent 197.5.
                            Select Case CmbPdfWaterPos.SelectedIndex
                                Case 0
                                    If Not TextStamp Is Nothing Then
                                        TextStamp.XIndent = 0
                                        TextStamp.YIndent = PdfPages.Pages(i2).PageInfo.Height - h
                                    End If
                                    ' In combined mode the image is skipped here, because the
                                    ' second position combo places it after this block.
                                    If Not ImageStamp Is Nothing And IsGM = False Then
                                        ImageStamp.XIndent = 0
                                        ImageStamp.YIndent = PdfPages.Pages(i2).PageInfo.Height - pwh.Height
                                    End If
                                Case 1
                                    If Not TextStamp Is Nothing Then
                                        TextStamp.XIndent = (PdfPages.Pages(i2).PageInfo.Width - w) / 2
                                        TextStamp.YIndent = PdfPages.Pages(i2).PageInfo.Height - h
                                    End If
                                    If Not ImageStamp Is Nothing And IsGM = False Then
                                        ImageStamp.XIndent = (PdfPages.Pages(i2).PageInfo.Width - pwh.Width) / 2
                                        ImageStamp.YIndent = PdfPages.Pages(i2).PageInfo.Height - pwh.Height
                                    End If
                                Case 2
                                    If Not TextStamp Is Nothing Then
                                        TextStamp.XIndent = PdfPages.Pages(i2).PageInfo.Width - w
                                        TextStamp.YIndent = PdfPages.Pages(i2).PageInfo.Height - h
                                    End If
                                    If Not ImageStamp Is Nothing And IsGM = False Then
                                        ImageStamp.XIndent = PdfPages.Pages(i2).PageInfo.Width - pwh.Width
                                        ImageStamp.YIndent = PdfPages.Pages(i2).PageInfo.Height - pwh.Height
                                    End If

                                Case 3
                                    If Not TextStamp Is Nothing Then
                                        TextStamp.XIndent = 0
                                        TextStamp.YIndent = (PdfPages.Pages(i2).PageInfo.Height - h) / 2
                                    End If
                                    If Not ImageStamp Is Nothing And IsGM = False Then
                                        ImageStamp.XIndent = 0
                                        ImageStamp.YIndent = (PdfPages.Pages(i2).PageInfo.Height - pwh.Height) / 2
                                    End If
                                Case 4

                                    If Not TextStamp Is Nothing Then
                                        TextStamp.XIndent = (PdfPages.Pages(i2).PageInfo.Width - w) / 2
                                        TextStamp.YIndent = (PdfPages.Pages(i2).PageInfo.Height - h) / 2
                                    End If

                                    If Not ImageStamp Is Nothing And IsGM = False Then
                                        ImageStamp.XIndent = (PdfPages.Pages(i2).PageInfo.Width - pwh.Width) / 2
                                        ImageStamp.YIndent = (PdfPages.Pages(i2).PageInfo.Height - pwh.Height) / 2
                                    End If

                                Case 5
                                    If Not TextStamp Is Nothing Then
                                        TextStamp.XIndent = PdfPages.Pages(i2).PageInfo.Width - w
                                        TextStamp.YIndent = (PdfPages.Pages(i2).PageInfo.Height - h) / 2
                                    End If

                                    If Not ImageStamp Is Nothing And IsGM = False Then
                                        ImageStamp.XIndent = PdfPages.Pages(i2).PageInfo.Width - pwh.Width
                                        ImageStamp.YIndent = (PdfPages.Pages(i2).PageInfo.Height - pwh.Height) / 2
                                    End If

                                Case 6
                                    If Not TextStamp Is Nothing Then
                                        TextStamp.XIndent = 0
                                        TextStamp.YIndent = 0
                                    End If

                                    If Not ImageStamp Is Nothing And IsGM = False Then
                                        ImageStamp.XIndent = 0
                                        ImageStamp.YIndent = 0
                                    End If

                                Case 7

                                    If Not TextStamp Is Nothing Then
                                        TextStamp.XIndent = (PdfPages.Pages(i2).PageInfo.Width - w) / 2
                                        TextStamp.YIndent = 0
                                    End If

                                    If Not ImageStamp Is Nothing And IsGM = False Then
                                        ImageStamp.XIndent = (PdfPages.Pages(i2).PageInfo.Width - pwh.Width) / 2
                                        ImageStamp.YIndent = 0
                                    End If

                                Case 8

                                    If Not TextStamp Is Nothing Then
                                        TextStamp.XIndent = PdfPages.Pages(i2).PageInfo.Width - w
                                        TextStamp.YIndent = 0
                                    End If

                                    If Not ImageStamp Is Nothing And IsGM = False Then
                                        ImageStamp.XIndent = PdfPages.Pages(i2).PageInfo.Width - pwh.Width
                                        ImageStamp.YIndent = 0
                                    End If
                                ' Position 9 tiles the page and adds each stamp inside the loop,
                                ' so CanAdd is cleared to avoid a second add below. Each step
                                ' moves right by the box width plus 10 and wraps to the next row
                                ' once X reaches Width - 5. A 149-wide box on a 595 page gives
                                ' stamps at 0, 159, 318 and 477 per row.
                                Case 9
                                    '全面,均匀排列
                                    CanAdd = False
                                    If Not TextStamp Is Nothing Then

                                        TextStamp.XIndent = 0
                                        TextStamp.YIndent = 0

                                        ' The loop keeps adding rows until YIndent reaches Height
                                        ' - 5. Each row is h + 10 above the last.
                                        Do
                                            PdfPages.Pages(i2).AddStamp(TextStamp)
                                            Application.DoEvents()
                                            TextStamp.XIndent = TextStamp.XIndent + w + 10
                                            If TextStamp.XIndent >= PdfPages.Pages(i2).PageInfo.Width - 5 Then
                                                TextStamp.XIndent = 0
                                                TextStamp.YIndent = TextStamp.YIndent + h + 10
                                            End If
                                        Loop While TextStamp.YIndent < PdfPages.Pages(i2).PageInfo.Height - 5
                                    End If

                                    If Not ImageStamp Is Nothing And IsGM = False Then

                                        ImageStamp.XIndent = 0
                                        ImageStamp.YIndent = 0
                                        Do
                                            PdfPages.Pages(i2).AddStamp(ImageStamp)
                                            Application.DoEvents()
                                            ImageStamp.XIndent = ImageStamp.XIndent + pwh.Width + 10
                                            If ImageStamp.XIndent >= PdfPages.Pages(i2).PageInfo.Width - 5 Then
                                                ImageStamp.XIndent = 0
                                                ImageStamp.YIndent = ImageStamp.YIndent + pwh.Height + 10
                                            End If
                                        Loop While ImageStamp.YIndent < PdfPages.Pages(i2).PageInfo.Height - 5
                                    End If
                                ' Position 10 centres the stamps horizontally with the text 80 and
                                ' the image 20 below the top edge. Position 11 mirrors this at 80
                                ' and 20 above the bottom.
                                Case 10
                                    '前后锚定
                                    If Not TextStamp Is Nothing Then
                                        TextStamp.XIndent = (PdfPages.Pages(i2).PageInfo.Width - w) / 2
                                        TextStamp.YIndent = PdfPages.Pages(i2).PageInfo.Height - 80
                                    End If
                                    If Not ImageStamp Is Nothing And IsGM = False Then
                                        ImageStamp.XIndent = (PdfPages.Pages(i2).PageInfo.Width - pwh.Width) / 2
                                        ImageStamp.YIndent = PdfPages.Pages(i2).PageInfo.Height - 20
                                    End If
                                Case 11 '前后锚定
                                    If Not TextStamp Is Nothing Then
                                        TextStamp.XIndent = (PdfPages.Pages(i2).PageInfo.Width - w) / 2
                                        TextStamp.YIndent = 80
                                    End If
                                    If Not ImageStamp Is Nothing And IsGM = False Then
                                        ImageStamp.XIndent = (PdfPages.Pages(i2).PageInfo.Width - pwh.Width) / 2
                                        ImageStamp.YIndent = 20
                                    End If

                                ' Both anchors: the top copy is added here at once, then the same
                                ' stamp is moved to the bottom offsets, where the regular add
                                ' after this block places it a second time.
                                Case 12
                                    '同时锚定
                                    If Not TextStamp Is Nothing Then
                                        TextStamp.XIndent = (PdfPages.Pages(i2).PageInfo.Width - w) / 2
                                        TextStamp.YIndent = PdfPages.Pages(i2).PageInfo.Height - 80
                                        PdfPages.Pages(i2).AddStamp(TextStamp)
                                    End If
                                    If Not ImageStamp Is Nothing And IsGM = False Then
                                        ImageStamp.XIndent = (PdfPages.Pages(i2).PageInfo.Width - pwh.Width) / 2
                                        ImageStamp.YIndent = PdfPages.Pages(i2).PageInfo.Height - 20
                                        PdfPages.Pages(i2).AddStamp(ImageStamp)
                                    End If
                                    If Not TextStamp Is Nothing Then
                                        TextStamp.XIndent = (PdfPages.Pages(i2).PageInfo.Width - w) / 2
                                        TextStamp.YIndent = 80

                                    End If

                                    If Not ImageStamp Is Nothing And IsGM = False Then
                                        ImageStamp.XIndent = (PdfPages.Pages(i2).PageInfo.Width - pwh.Width) / 2
                                        ImageStamp.YIndent = 20
                                    End If


                                ' Custom point given as percentages of the page, measured from the
                                ' left and from the top. The Y value is flipped to the PDF's
                                ' bottom-up axis, so 25% on a page 842 high gives 842 - 210.5 =
                                ' 631.5.
                                Case 13 ' 自定义坐标点

                                    If Not TextStamp Is Nothing Then
                                        TextStamp.XIndent = PdfPages.Pages(i2).PageInfo.Width * NWaterPosX.Value / 100
                                        TextStamp.YIndent = PdfPages.Pages(i2).PageInfo.Height - PdfPages.Pages(i2).PageInfo.Height * NWaterPosY.Value / 100

                                    End If

                                    If Not ImageStamp Is Nothing And IsGM = False Then
                                        ImageStamp.XIndent = PdfPages.Pages(i2).PageInfo.Width * NWaterPosX.Value / 100
                                        ImageStamp.YIndent = PdfPages.Pages(i2).PageInfo.Height - PdfPages.Pages(i2).PageInfo.Height * NWaterPosY.Value / 100

                                    End If

                            End Select
                            ' In combined mode the second combo positions the image with the same
                            ' index codes as the first. Its tiling differs: rows wrap once X
                            ' reaches Width minus 20% of the image width, and stop once Y reaches
                            ' Height minus the image height.
                            If IsGM Then
                                Select Case CmbPdfWaterPos2.SelectedIndex
                                    Case 0
                                        If Not ImageStamp Is Nothing Then
                                            ImageStamp.XIndent = 0
                                            ImageStamp.YIndent = PdfPages.Pages(i2).PageInfo.Height - pwh.Height

                                        End If
                                    Case 1 ' ="上-居中"
                                        If Not ImageStamp Is Nothing Then
                                            ImageStamp.XIndent = (PdfPages.Pages(i2).PageInfo.Width - pwh.Width) / 2
                                            ImageStamp.YIndent = PdfPages.Pages(i2).PageInfo.Height - pwh.Height
                                        End If

                                    Case 2 ' ="上-右对齐"
                                        If Not ImageStamp Is Nothing Then
                                            ImageStamp.XIndent = PdfPages.Pages(i2).PageInfo.Width - pwh.Width
                                            ImageStamp.YIndent = PdfPages.Pages(i2).PageInfo.Height - pwh.Height
                                        End If
                                    Case 3 ' ="中-左对齐"
                                        If Not ImageStamp Is Nothing Then
                                            ImageStamp.XIndent = 0
                                            ImageStamp.YIndent = (PdfPages.Pages(i2).PageInfo.Height - pwh.Height) / 2
                                        End If
                                    Case 4 ' ="中-居中对齐"
                                        If Not ImageStamp Is Nothing Then
                                            ImageStamp.XIndent = (PdfPages.Pages(i2).PageInfo.Width - pwh.Width) / 2
                                            ImageStamp.YIndent = (PdfPages.Pages(i2).PageInfo.Height - pwh.Height) / 2
                                        End If
                                    Case 5 ' ="中-右对齐"
                                        If Not ImageStamp Is Nothing Then
                                            ImageStamp.XIndent = PdfPages.Pages(i2).PageInfo.Width - pwh.Width
                                            ImageStamp.YIndent = (PdfPages.Pages(i2).PageInfo.Height - pwh.Height) / 2
                                        End If
                                    Case 6 ' ="下-左对齐"
                                        If Not ImageStamp Is Nothing Then
                                            ImageStamp.XIndent = 0
                                            ImageStamp.YIndent = 0
                                        End If
                                    Case 7 ' ="下-居中对齐"
                                        If Not ImageStamp Is Nothing Then
                                            ImageStamp.XIndent = (PdfPages.Pages(i2).PageInfo.Width - pwh.Width) / 2
                                            ImageStamp.YIndent = 0
                                        End If
                                    Case 8 '="    下-右对齐"
                                        If Not ImageStamp Is Nothing Then
                                            ImageStamp.XIndent = PdfPages.Pages(i2).PageInfo.Width - pwh.Width
                                            ImageStamp.YIndent = 0
                                        End If
                                    Case 9
                                        '全面,均匀排列
                                        CanAdd = False
                                        If Not ImageStamp Is Nothing Then

                                            ImageStamp.XIndent = 0
                                            ImageStamp.YIndent = 0
                                            Do

                                                PdfPages.Pages(i2).AddStamp(ImageStamp)
                                                Application.DoEvents()
                                                ImageStamp.XIndent = ImageStamp.XIndent + pwh.Width + 10
                                                If ImageStamp.XIndent >= PdfPages.Pages(i2).PageInfo.Width - pwh.Width * 0.2 Then
                                                    ImageStamp.XIndent = 0
                                                    ImageStamp.YIndent = ImageStamp.YIndent + pwh.Height + 10
                                                End If


                                            Loop While ImageStamp.YIndent < PdfPages.Pages(i2).PageInfo.Height - pwh.Height

                                        End If
                                    Case 10 ' 前后锚定
                                        If Not ImageStamp Is Nothing Then

                                            ImageStamp.XIndent = (PdfPages.Pages(i2).PageInfo.Width - pwh.Width) / 2
                                            ImageStamp.YIndent = PdfPages.Pages(i2).PageInfo.Height - 20
                                        End If


                                    Case 11 ' 前后锚定
                                        If Not ImageStamp Is Nothing Then

                                            ImageStamp.XIndent = (PdfPages.Pages(i2).PageInfo.Width - pwh.Width) / 2
                                            ImageStamp.YIndent = 20
                                        End If

                                    ' The top copy of the image is added here, and the bottom
                                    ' position set next is used by the regular add below.
                                    Case 12
                                        '同时锚定

                                        If Not ImageStamp Is Nothing Then
                                            ImageStamp.XIndent = (PdfPages.Pages(i2).PageInfo.Width - pwh.Width) / 2
                                            ImageStamp.YIndent = PdfPages.Pages(i2).PageInfo.Height - 20
                                            PdfPages.Pages(i2).AddStamp(ImageStamp)
                                        End If
                                        If Not ImageStamp Is Nothing Then
                                            ImageStamp.XIndent = (PdfPages.Pages(i2).PageInfo.Width - pwh.Width) / 2
                                            ImageStamp.YIndent = 20

                                        End If
                                    Case 13 ' 自定义坐标点

                                        If Not ImageStamp Is Nothing Then
                                            ImageStamp.XIndent = PdfPages.Pages(i2).PageInfo.Width * NWaterPosX2.Value / 100
                                            ImageStamp.YIndent = PdfPages.Pages(i2).PageInfo.Height - PdfPages.Pages(i2).PageInfo.Height * NWaterPosY2.Value / 100

                                        End If


                                End Select
                            End If

                            ' CanAdd is False only after a tiling layout has already placed its
                            ' stamps. Only pages added here count toward tPageCount.
                            If CanAdd Then
                                If Not TextStamp Is Nothing Then PdfPages.Pages(i2).AddStamp(TextStamp)
                                If Not ImageStamp Is Nothing Then PdfPages.Pages(i2).AddStamp(ImageStamp)
                                tPageCount += 1

                            End If
                        End If
                        ' Model files show "page/total；entry/last" so progress through both loops
                        ' is visible. For example, "3/10；1/2" is page 3 of 10 for entry 1 of 0 to
                        ' 2.
                        If Suc Then
                            PageGrid.Rows(i1).Cells(8).Value = i2 & "/" & PdfPages.Pages.Count & "；" & PageCountCount & "/" & PDZ
                            ' Leaves the page loop on abort, or for an unvalidated session once
                            ' the paired index passes 3.
                            If (IsValidated = False And PageCountCount > 3) Or GetPrintingInfos.Abort = True Then Exit For
                        Else

                            PageGrid.Rows(i1).Cells(8).Value = i2 & "/" & PdfPages.Pages.Count

                        End If
                        Application.DoEvents()
                    Next
                    ' Leaves the paired loop on abort, or for an unvalidated session once more
                    ' than three pages have been stamped in the whole run.
                    If GetPrintingInfos.Abort = True Or (IsValidated = False And tPageCount > 3) Then Exit For
                    ' Each model variant is saved to its own path. Error 61 (disk full) offers
                    ' Retry, which repeats the save, or Cancel, which aborts the run. The document
                    ' is then reopened from the source so the next entry starts from unstamped
                    ' pages.
                    If Suc Then
                        Do
                            On Error Resume Next

                            PdfPages.Save(PdfDemoPath)
                            If Err.Number = 61 And GetPrintingInfos.Abort = False Then
                                ResultCode = MsgBox(PdfDemoPath.Substring(0, 1) & "盘空间不足，请释放磁盘空间后重试保存！", MsgBoxStyle.Exclamation + MsgBoxStyle.RetryCancel, "消息")
                                If ResultCode = MsgBoxResult.Cancel Then
                                    GetPrintingInfos.Abort = True
                                    Exit Do
                                End If
                            End If
                        Loop Until Err.Number <> 61 Or GetPrintingInfos.Abort
                        PdfPages.Dispose()
                        PdfPages = Nothing
                        PdfPages = New Aspose.Pdf.Document(PdfPath)
                        PdfPages.Decrypt()

                    End If

                Next
                ' The row reports success once all paired passes have finished for this file.
                PageGrid.Rows(i1).Cells(8).Value = "Ok!"
            Else
                '2018-8-2追加：删除指定类型水印（不删单页水印）：
                Dim IsAdd As Boolean = False
                ' Removal uses the same page rules as stamping, including the jump to the last
                ' page for rule 2 and the last-page fallback for rule 6.
                For i2 = 1 To PdfPages.Pages.Count
                    IsAdd = False
                    Select Case CmbPdfWaterPages.SelectedIndex
                        Case 0
                            IsAdd = True
                        Case 1
                            If i2 = 1 Then IsAdd = True
                        Case 2 ' 单页加
                            i2 = PdfPages.Pages.Count
                            IsAdd = True
                        Case 3 ' 首尾页
                            If i2 = 1 Or i2 = PdfPages.Pages.Count Then IsAdd = True
                        Case 4 ' 偶页
                            If i2 Mod 2 = 0 Then IsAdd = True
                        Case 5 ' 奇页
                            If i2 Mod 2 = 1 Then IsAdd = True
                        Case 6 ' 指定页码范围
                            If i2 = NPdfWaterPage.Value Or (NPdfWaterPage.Value = 0 Or NPdfWaterPage.Value >= PdfPages.Pages.Count) And i2 = PdfPages.Pages.Count Then IsAdd = True
                    End Select

                    If IsAdd Then
                        ' Most removal modes copy the page into a new document, delete the
                        ' watermark annotations that match the rule, then remove matching stamps
                        ' through PdfContentEditor. The result is saved to Tmp.pdf under AppPath
                        ' and reloaded, and the cleaned page replaces the original at the same
                        ' index. Tmp.pdf is overwritten for each page.
                        Dim TempSave As Aspose.Pdf.Document = New Aspose.Pdf.Document

                        ' Removal rules: 0 removes all; 1 removes items whose text is empty, and 2
                        ' those whose text is not. 3 removes items whose lower edge sits within
                        ' 100 of the top, 4 those whose lower edge is under 100, and 7 those in
                        ' either band. 5 hides one image by its coordinates, and 6 removes items
                        ' matching a given text.
                        Select Case CmbDelWater.SelectedIndex
                            Case 0
                                TempSave.Pages.Add(PdfPages.Pages(i2))
                                Dim AC As Aspose.Pdf.Annotations.AnnotationCollection = TempSave.Pages(1).Annotations
                                For Each Ann As Annotation In AC
                                    If Ann.AnnotationType = AnnotationType.Watermark Then
                                        TempSave.Pages(1).Annotations.Delete(Ann)

                                    End If

                                Next

                                Dim Facades As Aspose.Pdf.Facades.PdfContentEditor
                                Dim stmInfo As Aspose.Pdf.Facades.StampInfo


                                Facades = New Aspose.Pdf.Facades.PdfContentEditor
                                Facades.BindPdf(TempSave)
                                ' GetStamps(1) lists the stamps on the single page of the
                                ' temporary document. Each listed stamp is then removed by its id
                                ' when it matches the rule.
                                Dim StampInfos As Aspose.Pdf.Facades.StampInfo() = Facades.GetStamps(1)

                                For Each stmInfo In StampInfos
                                    Facades.DeleteStampById(stmInfo.StampId)
                                Next
                                Facades.Save(AppPath & "/Tmp.pdf")
                                Facades.Dispose()
                                Facades = Nothing
                                TempSave = New Aspose.Pdf.Document(AppPath & "/Tmp.pdf")
                                ' The page is deleted and the cleaned copy inserted at the same
                                ' number, so page order is unchanged.
                                PdfPages.Pages.Delete(i2)
                                PdfPages.Pages.Insert(i2, TempSave.Pages(1))

                            Case 1
                                TempSave.Pages.Add(PdfPages.Pages(i2))
                                Dim AC As Aspose.Pdf.Annotations.AnnotationCollection = TempSave.Pages(1).Annotations
                                For Each Ann As Annotation In AC
                                    If Ann.AnnotationType = AnnotationType.Watermark Then
                                        If Ann.ToString = "" Then TempSave.Pages(1).Annotations.Delete(Ann)

                                    End If

                                Next

                                Dim Facades As Aspose.Pdf.Facades.PdfContentEditor
                                Dim stmInfo As Aspose.Pdf.Facades.StampInfo


                                Facades = New Aspose.Pdf.Facades.PdfContentEditor
                                Facades.BindPdf(TempSave)
                                Dim StampInfos As Aspose.Pdf.Facades.StampInfo() = Facades.GetStamps(1)

                                For Each stmInfo In StampInfos
                                    If stmInfo.Text = "" Then Facades.DeleteStampById(stmInfo.StampId)
                                Next
                                Facades.Save(AppPath & "/Tmp.pdf")
                                Facades.Dispose()
                                Facades = Nothing
                                TempSave = New Aspose.Pdf.Document(AppPath & "/Tmp.pdf")
                                PdfPages.Pages.Delete(i2)
                                PdfPages.Pages.Insert(i2, TempSave.Pages(1))

                            Case 2
                                TempSave.Pages.Add(PdfPages.Pages(i2))
                                Dim AC As Aspose.Pdf.Annotations.AnnotationCollection = TempSave.Pages(1).Annotations
                                For Each Ann As Annotation In AC
                                    If Ann.AnnotationType = AnnotationType.Watermark Then
                                        If Ann.ToString <> "" Then TempSave.Pages(1).Annotations.Delete(Ann)

                                    End If

                                Next

                                Dim Facades As Aspose.Pdf.Facades.PdfContentEditor
                                Dim stmInfo As Aspose.Pdf.Facades.StampInfo


                                Facades = New Aspose.Pdf.Facades.PdfContentEditor
                                Facades.BindPdf(TempSave)
                                Dim StampInfos As Aspose.Pdf.Facades.StampInfo() = Facades.GetStamps(1)

                                For Each stmInfo In StampInfos
                                    If stmInfo.Text <> "" Then Facades.DeleteStampById(stmInfo.StampId)
                                Next
                                Facades.Save(AppPath & "/Tmp.pdf")
                                Facades.Dispose()
                                Facades = Nothing
                                TempSave = New Aspose.Pdf.Document(AppPath & "/Tmp.pdf")
                                PdfPages.Pages.Delete(i2)
                                PdfPages.Pages.Insert(i2, TempSave.Pages(1))

                            Case 3
                                TempSave.Pages.Add(PdfPages.Pages(i2))
                                Dim AC As Aspose.Pdf.Annotations.AnnotationCollection = TempSave.Pages(1).Annotations
                                For Each Ann As Annotation In AC
                                    If Ann.AnnotationType = AnnotationType.Watermark Then
                                        ' The top band is measured by the annotation's lower-left
                                        ' Y: on a page 842 high, anything whose lower edge is
                                        ' above 742 is removed.
                                        If Ann.Rect.LLY > TempSave.Pages(1).PageInfo.Height - 100 Then
                                            TempSave.Pages(1).Annotations.Delete(Ann)
                                        End If
                                    End If

                                Next

                                Dim Facades As Aspose.Pdf.Facades.PdfContentEditor
                                Dim stmInfo As Aspose.Pdf.Facades.StampInfo


                                Facades = New Aspose.Pdf.Facades.PdfContentEditor
                                Facades.BindPdf(TempSave)
                                Dim StampInfos As Aspose.Pdf.Facades.StampInfo() = Facades.GetStamps(1)

                                For Each stmInfo In StampInfos
                                    If stmInfo.Rectangle.LLY > TempSave.Pages(1).PageInfo.Height - 100 Then Facades.DeleteStampById(stmInfo.StampId)
                                Next
                                Facades.Save(AppPath & "/Tmp.pdf")
                                Facades.Dispose()
                                Facades = Nothing
                                TempSave = New Aspose.Pdf.Document(AppPath & "/Tmp.pdf")
                                PdfPages.Pages.Delete(i2)
                                PdfPages.Pages.Insert(i2, TempSave.Pages(1))

                            Case 4
                                TempSave.Pages.Add(PdfPages.Pages(i2))
                                Dim AC As Aspose.Pdf.Annotations.AnnotationCollection = TempSave.Pages(1).Annotations
                                For Each Ann As Annotation In AC
                                    If Ann.AnnotationType = AnnotationType.Watermark Then
                                        ' The bottom band keeps the 100-unit margin, so items
                                        ' whose lower edge is below 100 are removed.
                                        If Ann.Rect.LLY < 100 Then
                                            TempSave.Pages(1).Annotations.Delete(Ann)
                                        End If
                                    End If

                                Next

                                Dim Facades As Aspose.Pdf.Facades.PdfContentEditor
                                Dim stmInfo As Aspose.Pdf.Facades.StampInfo


                                Facades = New Aspose.Pdf.Facades.PdfContentEditor
                                Facades.BindPdf(TempSave)
                                Dim StampInfos As Aspose.Pdf.Facades.StampInfo() = Facades.GetStamps(1)

                                For Each stmInfo In StampInfos
                                    If stmInfo.Rectangle.LLY < 100 Then Facades.DeleteStampById(stmInfo.StampId)
                                Next
                                Facades.Save(AppPath & "/Tmp.pdf")
                                Facades.Dispose()
                                Facades = Nothing
                                TempSave = New Aspose.Pdf.Document(AppPath & "/Tmp.pdf")
                                PdfPages.Pages.Delete(i2)
                                PdfPages.Pages.Insert(i2, TempSave.Pages(1))

                            Case 5
                                ' Mode 5 works on the page in place. CmbDelPicIndex holds
                                ' "llx,lly,urx,ury", and the first image placement whose four
                                ' corners each lie within 5 units of those values is hidden.
                                Dim TA As New Aspose.Pdf.ImagePlacementAbsorber
                                Dim Temp() As String
                                Temp = CmbDelPicIndex.Text.Split(",")
                                TA.Visit(PdfPages.Pages(i2))

                                For Each TIP As Aspose.Pdf.ImagePlacement In TA.ImagePlacements
                                    ' The tolerance allows small rounding in the typed
                                    ' coordinates. For example, "100,200,300,400" matches an image
                                    ' at 103, 198, 301, 402.
                                    Dim IsThis As Boolean = Math.Abs(TIP.Rectangle.LLX - CDbl(Temp(0))) <= 5
                                    IsThis = IsThis And Math.Abs(TIP.Rectangle.LLY - CDbl(Temp(1))) <= 5
                                    IsThis = IsThis And Math.Abs(TIP.Rectangle.URX - CDbl(Temp(2))) <= 5
                                    IsThis = IsThis And Math.Abs(TIP.Rectangle.URY - CDbl(Temp(3))) <= 5
                                    If IsThis Then TIP.Hide() : Exit For

                                Next

                            Case 6
                                TempSave.Pages.Add(PdfPages.Pages(i2))
                                Dim AC As Aspose.Pdf.Annotations.AnnotationCollection = TempSave.Pages(1).Annotations

                                For Each Ann As Annotation In AC
                                    If Ann.AnnotationType = AnnotationType.Watermark Then
                                        ' An annotation or stamp is removed only when its text
                                        ' equals the box's text exactly, untrimmed.
                                        If Ann.ToString = TDelWaterText.Text Then TempSave.Pages(1).Annotations.Delete(Ann)

                                    End If

                                Next
                                Dim Facades As Aspose.Pdf.Facades.PdfContentEditor
                                Dim stmInfo As Aspose.Pdf.Facades.StampInfo


                                Facades = New Aspose.Pdf.Facades.PdfContentEditor
                                Facades.BindPdf(TempSave)
                                Dim StampInfos As Aspose.Pdf.Facades.StampInfo() = Facades.GetStamps(1)

                                For Each stmInfo In StampInfos

                                    If stmInfo.Text = TDelWaterText.Text Then Facades.DeleteStampById(stmInfo.StampId)
                                Next
                                Facades.Save(AppPath & "/Tmp.pdf")
                                Facades.Dispose()
                                Facades = Nothing
                                TempSave = New Aspose.Pdf.Document(AppPath & "/Tmp.pdf")
                                PdfPages.Pages.Delete(i2)
                                PdfPages.Pages.Insert(i2, TempSave.Pages(1))

                                '开始续查水印文本
                                Dim ParaAbsorber As New Aspose.Pdf.Text.ParagraphAbsorber

                                ParaAbsorber.Visit(PdfPages.Pages(i2))
                                Dim TempStr As String = ""
                                For Each pageMarkUp As Aspose.Pdf.Text.PageMarkup In ParaAbsorber.PageMarkups
                                    TempStr = ""
                                    ' ChildFrag collects the fragments joined so far and grows by
                                    ' one slot per fragment that does not complete a match.
                                    Dim ChildFrag(FragIndex) As Aspose.Pdf.Text.TextFragment
                                    For Each fragment As Aspose.Pdf.Text.TextFragment In pageMarkUp.TextFragments
                                        ReDim Preserve ChildFrag(FragIndex)

                                        ChildFrag(FragIndex) = fragment
                                        TempStr = TempStr & fragment.Text
                                        If TempStr.Contains(TDelWaterText.Text) Then
                                            ' On a match every earlier fragment is blanked, and
                                            ' only the last fragment is trimmed, since its tail
                                            ' may belong to following text.
                                            For n As Integer = 0 To ChildFrag.GetUpperBound(0) - 1
                                                ChildFrag(n).Text = ""
                                            Next
                                            Dim TempText As String = ChildFrag(ChildFrag.GetUpperBound(0)).Text
                                            Dim TL As Integer = TempText.Length
                                            Dim Found As Boolean = False

                                            ' Finds the shortest prefix of the last fragment, of
                                            ' at least 2 characters, that is not part of the
                                            ' target, and removes all characters before it. Target
                                            ' "DRAFT" with fragment "FT page": "FT" is part of the
                                            ' target but "FT " is not, so t = 3 removes 2
                                            ' characters and leaves " page".
                                            For t As Integer = 2 To TL
                                                If Not TDelWaterText.Text.Contains(TempText.Substring(0, t)) Then
                                                    ChildFrag(ChildFrag.GetUpperBound(0)).Text = ChildFrag(ChildFrag.GetUpperBound(0)).Text.Remove(0, t - 1)
                                                    Found = True
                                                    Exit For
                                                End If
                                            Next
                                            ' When every prefix belongs to the target, the whole
                                            ' fragment is part of the watermark and is cleared.
                                            If Not Found Then ChildFrag(ChildFrag.GetUpperBound(0)).Text = ""

                                            ' The buffer and index restart so the next occurrence
                                            ' is collected from scratch.
                                            Erase ChildFrag
                                            FragIndex = 0
                                            ReDim Preserve ChildFrag(FragIndex)

                                        Else
                                            FragIndex += 1
                                        End If
                                    Next

                                Next

                            Case 7
                                TempSave.Pages.Add(PdfPages.Pages(i2))

                                Dim AC As Aspose.Pdf.Annotations.AnnotationCollection = TempSave.Pages(1).Annotations
                                For Each Ann As Annotation In AC
                                    If Ann.AnnotationType = AnnotationType.Watermark Then
                                        If Ann.Rect.LLY > TempSave.Pages(1).PageInfo.Height - 100 Or Ann.Rect.LLY < 100 Then
                                            TempSave.Pages(1).Annotations.Delete(Ann)
                                        End If
                                    End If

                                Next

                                Dim Facades As Aspose.Pdf.Facades.PdfContentEditor
                                Dim stmInfo As Aspose.Pdf.Facades.StampInfo


                                Facades = New Aspose.Pdf.Facades.PdfContentEditor
                                Facades.BindPdf(TempSave)
                                Dim StampInfos As Aspose.Pdf.Facades.StampInfo() = Facades.GetStamps(1)

                                For Each stmInfo In StampInfos
                                    If stmInfo.Rectangle.LLY > TempSave.Pages(1).PageInfo.Height - 100 Or stmInfo.Rectangle.LLY < 100 Then Facades.DeleteStampById(stmInfo.StampId)
                                Next
                                Facades.Save(AppPath & "/Tmp.pdf")

                                Facades.Dispose()
                                Facades = Nothing
                                TempSave = New Aspose.Pdf.Document(AppPath & "/Tmp.pdf")
                                PdfPages.Pages.Delete(i2)
                                PdfPages.Pages.Insert(i2, TempSave.Pages(1))

                        End Select

                    End If
                    Application.DoEvents()
                    ' An unvalidated session stops once the page number passes half the page
                    ' count. With 10 pages, the loop ends after page 6.
                    If (IsValidated = False And i2 > PdfPages.Pages.Count / 2) Or GetPrintingInfos.Abort = True Then Exit For
                Next
            End If


            ' Save loop. The result overwrites the source, or goes to the output folder under the
            ' base name with a .pdf extension. Error 61 (disk full) shows the first character of
            ' the path as the drive and offers Retry or Cancel, and Cancel sets the abort flag.
            Do
                Dim SavePath As String
                If ChSaveAs.Checked = False Then
                    SavePath = PdfPath
                    On Error Resume Next
                    PdfPages.Save(PdfPath)
                Else
                    SavePath = TOutputDir.Text
                    On Error Resume Next
                    PdfPages.Save(TOutputDir.Text & "/" & PageGrid.Rows(i1).Cells(1).Value & ".pdf")
                End If
                If Err.Number = 61 And GetPrintingInfos.Abort = False Then
                    ResultCode = MsgBox(SavePath.Substring(0, 1) & "盘空间不足，请释放磁盘空间后重试保存！", MsgBoxStyle.Exclamation + MsgBoxStyle.RetryCancel, "消息")
                    If ResultCode = MsgBoxResult.Cancel Then
                        GetPrintingInfos.Abort = True
                        Exit Do
                    End If
                End If
            Loop Until Err.Number <> 61 Or GetPrintingInfos.Abort

' Target for files that fail to open. An unvalidated session stops after the fourth file (indexes
' 0 to 3), and an abort stops the batch.
WaterFileDone:
            If (IsValidated = False And i1 >= 3) Or GetPrintingInfos.Abort = True Then Exit For
' Target for mode 7 rows with no matching image. It skips the file limit and only lets the UI
' refresh before the next row.
L8:
            Application.DoEvents()
        Next
        ' Shown after a finished, limited or aborted run alike. Answering Yes opens the output
        ' folder.
        ResultCode = MsgBox("水印处理完毕！" & vbCrLf & "要打开输出目录吗？", vbYesNo + vbInformation, "消息")
        If ResultCode = vbYes Then
            OpenFolder(TOutputDir.Text, False, False)
        End If
        ' Unlocks the controls locked before the loop and puts the measuring label back on show
        ' with its one-character sample.
        SetControlsState(False)
        LWater.Visible = True
        LWater.Text = "字"


    End Sub

End Class
