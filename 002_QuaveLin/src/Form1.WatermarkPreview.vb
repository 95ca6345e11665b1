' Drives the watermark panel of the form: it builds lists of paired watermarks, renders one PDF
' page as a preview and keeps a text label (LWaterPre) or a picture (PicFor) positioned over it as
' the controls change. CmdWaterPre_Click renders the page with Aspose.Pdf, fits it inside PreW by
' PreH and stores PreZoomRatio. The font, position and rotation handlers multiply that ratio into
' sizes and offsets, so their results only match the page after a preview has been made.
' CmdWaterPre.Tag set to 1 is the shared flag that a preview exists. Other handlers fill file
' lists, pick images out of a page for removal and export pages to JPEG files.
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Indexes 2 and 5 of CmbPdfWaters read watermark texts from a text file, and 3 and 6 take
    ''' image files. Any other index only beeps. Entries are appended to CmbPdfPairedWater without
    ''' clearing it, so repeated clicks add to the list.
    ''' </summary>
    Private Sub CmdWaterAdd_Click(sender As Object, e As EventArgs) Handles CmdWaterAdd.Click
        Dim tString As String = ""
        If CmbPdfWaters.SelectedIndex = 2 Or CmbPdfWaters.SelectedIndex = 5 Then
            '文本水印
            FileOpen.Title = "请指定作为水印文字来源的文本文件(每行一个水印文字，截取最多前面30个字符；数据记录存于Excel中的，请先自行转换另存为txt)"
            FileOpen.Multiselect = False
            FileOpen.Filter = "文本文件|*.txt"
            FileOpen.FileName = ""
            If FileOpen.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub
            CmdWaterAdd.Enabled = False
            Dim sr As New IO.StreamReader(FileOpen.FileName)
            Do Until sr.EndOfStream
                ' Each line is trimmed and then cut to its first 30 characters, so a 45-character
                ' line keeps 30. Blank lines are skipped.
                tString = sr.ReadLine.Trim
                tString = Strings.Left(tString, 30)
                If tString <> "" Then CmbPdfPairedWater.Items.Add(tString)
                ' The running count is shown on the button, and DoEvents lets it repaint while a
                ' long file is read.
                CmdWaterAdd.Text = "+..." & CmbPdfPairedWater.Items.Count
                Application.DoEvents()
            Loop
            sr.Close()
            sr.Dispose()
            sr = Nothing
            MsgBox("配对文字水印列表读取完毕！", MsgBoxStyle.Information, "消息")
            CmdWaterAdd.Enabled = True
            ' Selects the first entry so the paired list has a current item.
            If CmbPdfPairedWater.Items.Count <> 0 Then CmbPdfPairedWater.SelectedIndex = 0
        ElseIf CmbPdfWaters.SelectedIndex = 3 Or CmbPdfWaters.SelectedIndex = 6 Then
            '图片水印
            FileOpen.Title = "请添加作为水印图片来源的图片文件"
            FileOpen.Multiselect = True
            FileOpen.FileName = ""
            FileOpen.Filter = "图片文件|*.jpg;*.jpeg;*.png;*.bmp;*.tif;*.tiff"
            If FileOpen.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
            CmdWaterAdd.Enabled = False
            ' The paths are stored as chosen. Their contents are not opened here.
            For Each itms As String In FileOpen.FileNames
                CmbPdfPairedWater.Items.Add(itms)
                CmdWaterAdd.Text = "+..." & CmbPdfPairedWater.Items.Count
            Next
            MsgBox("配对图片水印文件列表读取完毕！", MsgBoxStyle.Information, "消息")
            CmdWaterAdd.Enabled = True
            If CmbPdfPairedWater.Items.Count <> 0 Then CmbPdfPairedWater.SelectedIndex = 0
        Else
            Beep()
        End If

    End Sub


    ''' <summary>
    ''' Choices whose text contains "定制)" are pushed back to index 0. Setting SelectedIndex
    ''' re-raises this event, which then takes the Else path with index 0. The last three statements
    ''' run on both paths.
    ''' </summary>
    Private Sub CmbWaterText_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbWaterText.SelectedIndexChanged
        If (CmbWaterText.Text.Contains("定制)")) Then
            CmbWaterText.SelectedIndex = 0
            Beep()
        Else
            Dim tWText As String = ""

            ' Errors from here on are passed over, for example when the grid has no current row.
            ' This lets the fixed and clock-based cases still produce text.
            On Error Resume Next
            ' Builds the folder/name.extension path from grid columns 3, 1 and 2. Only case 5 uses
            ' it.
            Dim tfn As String = PageGrid.CurrentRow.Cells(3).Value & "/" & PageGrid.CurrentRow.Cells(1).Value & "." & PageGrid.CurrentRow.Cells(2).Value
            Select Case CmbWaterText.SelectedIndex
                Case 0
                    tWText = "机密"
                    CmbWaterText.Text = "机密"
                Case 1
                    ' Uses the name held in grid column 1 as the text.
                    tWText = PageGrid.CurrentRow.Cells(1).Value
                Case 2
                    ' Fields are zero-padded, so month 3 becomes "03".
                    tWText = Now.Year & "-" & Format(Now.Month, "00") & "-" & Format(Now.Day, "00")
                Case 3
                    tWText = Format(Now.Hour, "00") & ":" & Format(Now.Minute, "00") & ":" & Format(Now.Second, "00")
                Case 4
                    tWText = Now.Year & "-" & Format(Now.Month, "00") & "-" & Format(Now.Day, "00")
                    tWText &= " " & Format(Now.Hour, "00") & ":" & Format(Now.Minute, "00") & ":" & Format(Now.Second, "00")
                Case 5
                    On Error Resume Next
                    '获取文件的修改时间
                    Dim fdt = FileDateTime(tfn)
                    ' If FileDateTime fails, for example because tfn does not exist, the current
                    ' time stands in.
                    If Err.Number <> 0 Then
                        fdt = Now
                    End If
                    tWText = fdt.Year & "-" & Format(fdt.Month, "00") & "-" & Format(fdt.Day, "00")
                    tWText &= " " & Format(fdt.Hour, "00") & ":" & Format(fdt.Minute, "00") & ":" & Format(fdt.Second, "00")
                Case Else
                    ' Typed text is trimmed and limited to 30 characters. With fewer characters
                    ' the Substring call raises an error, which On Error Resume Next passes over,
                    ' so the trimmed text is kept.
                    tWText = CmbWaterText.Text.Trim
                    tWText = tWText.Substring(0, 30)
            End Select
            ' A non-empty Tag means CmdWaterPre_Click has already rendered a preview.
            If CmdWaterPre.Tag <> "" Then
                PicPre.Visible = True
            End If

            If PicPre.Visible Then
                LWaterPre.Text = tWText
                LWaterPre.Visible = True
                ' Offset is a percentage of the preview size scaled by PreZoomRatio. Width 600
                ' with X at 50 gives 300, and a ratio of 0.5 makes it 150.
                LWaterPre.Location = New Point(Convert.ToSingle(PicPre.Width * NWaterPosX.Value / 100) * PreZoomRatio,
                                                 Convert.ToSingle(PicPre.Height * NWaterPosY.Value / 100) * PreZoomRatio)
            Else
                LWaterPre.Visible = False
            End If
        End If
        ' Resets the page choice. TDelWaterText is enabled only for index 0. Setting the size to
        ' 80 fires NWaterFontSize_ValueChanged whenever the value actually changes.
        CmbPdfWaterPages.SelectedIndex = 0
        TDelWaterText.Enabled = CmbWaterText.SelectedIndex = 0
        NWaterFontSize.Value = 80
    End Sub

    Private Sub PicWaterColor_Click(sender As Object, e As EventArgs) Handles PicWaterColor.Click
        ' The chosen colour updates both the swatch and the text colour of LWater.
        If CD.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
        PicWaterColor.BackColor = CD.Color
        LWater.ForeColor = CD.Color
    End Sub

    Private Sub ChB_CheckedChanged(sender As Object, e As EventArgs) Handles ChB.CheckedChanged
        If ChB.Checked Then
            ' The size is scaled by PreZoomRatio to match the preview scale, so 80 points at a
            ' ratio of 0.25 becomes 20. The style is bold while ChB is checked.
            LWater.Font = New Font(CmbWaterFontname.Text, Convert.ToSingle(NWaterFontSize.Value) * PreZoomRatio, FontStyle.Bold, GraphicsUnit.Point)
        Else
            LWater.Font = New Font(CmbWaterFontname.Text, Convert.ToSingle(NWaterFontSize.Value) * PreZoomRatio, FontStyle.Regular, GraphicsUnit.Point)
        End If
    End Sub

    Private Sub NWaterFontSize_ValueChanged(sender As Object, e As EventArgs) Handles NWaterFontSize.ValueChanged
        ' Rebuilds LWater's font the same way as ChB_CheckedChanged does.
        If ChB.Checked Then
            LWater.Font = New Font(CmbWaterFontname.Text, Convert.ToSingle(NWaterFontSize.Value) * PreZoomRatio, FontStyle.Bold, GraphicsUnit.Point)
        Else
            LWater.Font = New Font(CmbWaterFontname.Text, Convert.ToSingle(NWaterFontSize.Value) * PreZoomRatio, FontStyle.Regular, GraphicsUnit.Point)
        End If
    End Sub

    Private Sub CmbWaterFontname_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbWaterFontname.SelectedIndexChanged
        ' Rebuilds LWater's font the same way as ChB_CheckedChanged does.
        If ChB.Checked Then
            LWater.Font = New Font(CmbWaterFontname.Text, Convert.ToSingle(NWaterFontSize.Value) * PreZoomRatio, FontStyle.Bold, GraphicsUnit.Point)
        Else
            LWater.Font = New Font(CmbWaterFontname.Text, Convert.ToSingle(NWaterFontSize.Value) * PreZoomRatio, FontStyle.Regular, GraphicsUnit.Point)
        End If
    End Sub

    Private Sub CmdDPdf_Click(sender As Object, e As EventArgs) Handles CmdDPdf.Click
        ' ChPdfMergeFromPics takes precedence over ChPdfImage, and PDF-only is the fallback.
        If ChPdfMergeFromPics.Checked = True Then
            FileOpen.Title = "添加待配对拼合的图片文件"
            FileOpen.Filter = "图片|*.jpeg;*.jpg;*.png;*.gif;*.bmp"
        ElseIf ChPdfImage.Checked = True Then
            FileOpen.Title = "添加待配对拼合的图片或Pdf文件"
            FileOpen.Filter = "图片|*.jpeg;*.jpg;*.png;*.gif;*.bmp;*.pdf"
        Else
            FileOpen.Title = "添加待配对拼合的Pdf文件"
            FileOpen.Filter = "Pdf|*.pdf"
        End If
        FileOpen.Multiselect = True
        If FileOpen.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub
        ' SetControlsState(True) and SetControlsState(False) wrap the adding loop.
        SetControlsState(True)
        CmdDPdf.Enabled = False
        Dim fn As Long
        For Each itm As String In FileOpen.FileNames
            fn += 1
            CmbDPdfList.Items.Add(itm)
            ' Re-selecting index 0 on each pass keeps the first file selected. Tag holds the
            ' running count shown on the button.
            CmbDPdfList.SelectedIndex = 0
            CmdDPdf.Tag = CmbDPdfList.Items.Count
            CmdDPdf.Text = "+..." & CmdDPdf.Tag
        Next
        MsgBox("文件添加完毕！", MsgBoxStyle.Information, "消息")
        CmdDPdf.Enabled = True
        SetControlsState(False)
    End Sub

    Private Sub ChDPdfList_CheckedChanged(sender As Object, e As EventArgs) Handles ChDPdfList.CheckedChanged
        ' Toggling the box always empties the list and resets the counter. The list and the add
        ' button follow the box.
        CmbDPdfList.Items.Clear()
        CmbDPdfList.Enabled = ChDPdfList.Checked
        CmdDPdf.Enabled = ChDPdfList.Checked
        CmdDPdf.Text = "+..."
        CmdDPdf.Tag = 0
    End Sub

    Private Sub CmdWaterPre_Click(sender As Object, e As EventArgs) Handles CmdWaterPre.Click
        ' The preview needs a row in PageGrid. The file is always opened as column 3/column 1 plus
        ' ".pdf".
        If PageGrid.Rows.Count = 0 Then
            Beep()
            Exit Sub
        End If
        LWaterPre.Text = TDelWaterText.Text
        CmdWaterPre.Enabled = False

        Dim ifn As String = PageGrid.CurrentRow.Cells(3).Value & "/" & PageGrid.CurrentRow.Cells(1).Value & ".pdf"
        Dim doc As New Aspose.Pdf.Document(ifn)

        Dim cpg As Integer
        Dim tt As Integer = doc.Pages.Count
        cpg = NPrePage.Value
        ' A page number of 0, or one at or past the end, selects the last page. For a 10-page
        ' file, 0 or 12 both give page 10.
        If cpg = 0 Or cpg >= tt Then
            cpg = tt
        End If

        Dim st As New MemoryStream()
        '导出该文件的第cpg页到图片
        Dim tw, th As Integer
        tw = doc.Pages(cpg).PageInfo.Width
        th = doc.Pages(cpg).PageInfo.Height
        '把每页的转成对应的图片
        Dim rate As Single = tw / th
        If tw > PreW Then
            tw = PreW
            th = tw / rate
        End If
        If th > PreH Then
            th = PreH
            tw = th * rate
        End If
        Dim option1 As New Aspose.Pdf.Devices.JpegDevice(tw, th, New Aspose.Pdf.Devices.Resolution(300), 90)
        ' The ratio of preview width to page width, e.g. 353/595 ≈ 0.593. The size, position and
        ' rotation handlers reuse it.
        PreZoomRatio = tw / doc.Pages(cpg).PageInfo.Width
        ' The page is rendered into memory before the document is disposed, so the image no longer
        ' depends on the file.
        option1.Process(doc.Pages(cpg), st)
        doc.Dispose()
        Dim tImg As Image = Image.FromStream(st)
        ' Applies the page rotation chosen in NPdfPageRotate to the preview image.
        If NPdfPageRotate.Value <> 0 Then tImg = DrawRatateRect(CType(tImg, Bitmap), NPdfPageRotate.Value)
        ' PicPre gets a clone, so the working image can be disposed straight away.
        PicPre.Image = tImg.Clone()
        PicPre.Refresh()
        tImg.Dispose()
        tImg = Nothing
        PicPre.Visible = True
        LHidePre.Visible = True
        ' Marks the preview as available for CmbWaterText_SelectedIndexChanged.
        CmdWaterPre.Tag = 1
        ' Refreshes the rotated and faded logo in PCavas for the current settings.
        NRotateAngle_ValueChanged(sender, e)
        ' The index is converted to its digit and looked up in the string. Index 4 is in both
        ' "0245" and "1346", so it shows both the text and the picture overlay.
        If "0245".Contains(CmbPdfWaters.SelectedIndex) Then
            If ChB.Checked Then
                LWaterPre.Font = New Font(CmbWaterFontname.Text, Convert.ToSingle(NWaterFontSize.Value) * PreZoomRatio, FontStyle.Bold, GraphicsUnit.Point)
            Else
                LWaterPre.Font = New Font(CmbWaterFontname.Text, Convert.ToSingle(NWaterFontSize.Value) * PreZoomRatio, FontStyle.Regular, GraphicsUnit.Point)
            End If
            ' Places the label at the percentage position of the preview size.
            LWaterPre.Location = New Point(PicPre.Width * NWaterPosX.Value / 100, PicPre.Height * NWaterPosY.Value / 100)
        End If

        LWaterPre.Visible = "0245".Contains(CmbPdfWaters.SelectedIndex)
        If "1346".Contains(CmbPdfWaters.SelectedIndex) Then
            ' MyLogo keeps the unrotated logo for NRotateAngle_ValueChanged. The loaded original
            ' is disposed once the rotated copy exists.
            tImg = Image.FromFile(LPicSY.Text)
            MyLogo = tImg.Clone
            Dim srcImg As Image = tImg
            tImg = DrawRatateRect(CType(tImg, Bitmap), NRotateAngle.Value)
            srcImg.Dispose()
            ' Opacity percent times 2.55 maps 0–100 onto 0–255, so 40 becomes 102.
            tImg = SetOpacity(tImg, NSYOpacity.Value * 2.55)
            PicFor.Image = tImg.Clone()
            tImg.Dispose()
            tImg = Nothing
            PicFor.Refresh()
            PicFor.Location = New Point(Convert.ToSingle(PicPre.Width * NWaterPosX.Value / 100) * PreZoomRatio,
                                    Convert.ToSingle(PicPre.Height * NWaterPosY.Value / 100) * PreZoomRatio)

        End If

        PicFor.Visible = "1346".Contains(CmbPdfWaters.SelectedIndex)

        CmdWaterPre.Enabled = True
    End Sub


    Private Sub CmbPdfWaterPos2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbPdfWaterPos2.SelectedIndexChanged
        ' The second X/Y pair is editable only for index 13 of CmbPdfWaterPos2.
        NWaterPosX2.Enabled = CmbPdfWaterPos2.SelectedIndex = 13
        NWaterPosY2.Enabled = CmbPdfWaterPos2.SelectedIndex = 13
    End Sub

    Private Sub NWaterPosX_ValueChanged(sender As Object, e As EventArgs) Handles NWaterPosX.ValueChanged
        ' The label moves when it is visible or when the second position is enabled. Otherwise a
        ' visible PicFor moves.
        If LWaterPre.Visible Or NWaterPosX2.Enabled Then
            LWaterPre.Location = New Point(Convert.ToSingle(PicPre.Width * NWaterPosX.Value / 100) * PreZoomRatio,
                                           Convert.ToSingle(PicPre.Height * NWaterPosY.Value / 100) * PreZoomRatio)
        ElseIf PicFor.Visible Then
            PicFor.Location = New Point(Convert.ToSingle(PicPre.Width * NWaterPosX.Value / 100) * PreZoomRatio,
                                      Convert.ToSingle(PicPre.Height * NWaterPosY.Value / 100) * PreZoomRatio)
        End If
    End Sub

    ''' <summary>
    ''' Saves pages of sFile as JPEG files in SavePath and sets PageCount to the document's page
    ''' count. With ExtractAll or EndPage 0, every page is saved. A negative EndPage counts back
    ''' from the end: 10 pages with -3 gives 7, floored at 1. If the result falls below StPage the
    ''' two are swapped, so StPage 5 with EndPage -8 becomes pages 2 to 5.
    ''' </summary>
    Private Function ExtractPDFToImages(ByVal sFile As String, ByVal SavePath As String, ByVal LicenseFile As String, Optional ByVal Bits As Integer = 0, Optional ByRef Label As Label = Nothing, Optional ByVal Res As Integer = 1200, Optional ZoomInRate As Single = 1.0F, Optional ByVal JpgQuality As Integer = 100,
    Optional ByVal ExtractAll As Boolean = True, Optional ByVal StPage As Integer = 1, Optional ByVal EndPage As Integer = 0, Optional ByRef PageCount As Integer = 1) As Integer
        Dim lic As New Aspose.Pdf.License
        ' Licence and loading errors are passed over, so the export still runs without a licence.
        On Error Resume Next
        lic.SetLicense(LicenseFile)
        On Error Resume Next
        Dim doc As New Aspose.Pdf.Document(sFile)
        Dim tt As Integer
        tt = doc.Pages.Count
        PageCount = tt
        Dim res1 As New Aspose.Pdf.Devices.Resolution(Res)
        Dim sSave, st As String
        Dim i As Integer
        If EndPage = 0 Or ExtractAll Then
            EndPage = tt
        Else
            If EndPage < 0 Then
                EndPage = tt + EndPage
                If EndPage <= 1 Then EndPage = 1
                If EndPage < StPage Then
                    i = StPage : StPage = EndPage : EndPage = i
                End If
            End If
        End If


        For i = 1 To tt
            If ExtractAll Or ((Not ExtractAll) And (i >= StPage) And (i <= EndPage)) Then
                If Bits <> 0 Then
                    ' Pads the page number to Bits digits, so page 7 with Bits 4 is named "0007".
                    ' With Bits 0 it is named "7".
                    st = "0000000000000000" & i
                    st = Strings.Right(st, Bits)
                Else
                    st = i
                End If
                sSave = SavePath & "\" & st & ".jpg"
                ' Output size is the page size times ZoomInRate, at the resolution and JPEG
                ' quality passed in.
                Dim option1 As New Aspose.Pdf.Devices.JpegDevice(doc.Pages(i).PageInfo.Width * ZoomInRate, doc.Pages(i).PageInfo.Height * ZoomInRate, res1, JpgQuality)
                option1.Process(doc.Pages(i), sSave)
                ' ProgInfos carries the progress as "page/total", and DoEvents lets the form show
                ' it.
                ProgInfos = i & "/" & tt
                Application.DoEvents()
            End If
        Next
        doc.Dispose()
        doc = Nothing
    End Function

    Private Sub NWaterPosY_ValueChanged(sender As Object, e As EventArgs) Handles NWaterPosY.ValueChanged
        If LWaterPre.Visible Or NWaterPosX2.Enabled Then
            LWaterPre.Location = New Point(Convert.ToSingle(PicPre.Width * NWaterPosX.Value / 100) * PreZoomRatio,
                                     Convert.ToSingle(PicPre.Height * NWaterPosY.Value / 100) * PreZoomRatio)
        ElseIf PicFor.Visible Then
            PicFor.Location = New Point(Convert.ToSingle(PicPre.Width * NWaterPosX.Value / 100) * PreZoomRatio,
                                      Convert.ToSingle(PicPre.Height * NWaterPosY.Value / 100) * PreZoomRatio)
        End If
    End Sub

    Private Sub NWaterPosX2_ValueChanged(sender As Object, e As EventArgs) Handles NWaterPosX2.ValueChanged
        ' The second position moves only PicFor.
        PicFor.Location = New Point(Convert.ToSingle(PicPre.Width * NWaterPosX2.Value / 100) * PreZoomRatio,
                                             Convert.ToSingle(PicPre.Height * NWaterPosY2.Value / 100) * PreZoomRatio)
    End Sub

    Private Sub CmbDelWater_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbDelWater.SelectedIndexChanged
        ' These controls are enabled only in removal mode: image picking for index 5 and text
        ' entry for index 6.
        CmdPickImg.Enabled = CmbDelWater.SelectedIndex = 5 And RPdfWaterRemoval.Checked
        TDelWaterText.Enabled = CmbDelWater.SelectedIndex = 6 And RPdfWaterRemoval.Checked
        NPrePage.Enabled = CmbDelWater.SelectedIndex = 5 And RPdfWaterRemoval.Checked
        CmbPdfWaterPages.SelectedIndex = 0
    End Sub

    Private Sub NWaterPosY2_ValueChanged(sender As Object, e As EventArgs) Handles NWaterPosY2.ValueChanged
        ' The second position moves only PicFor.
        PicFor.Location = New Point(Convert.ToSingle(PicPre.Width * NWaterPosX2.Value / 100) * PreZoomRatio,
                                             Convert.ToSingle(PicPre.Height * NWaterPosY2.Value / 100) * PreZoomRatio)
    End Sub

    Private Sub CmdPickImg_Click(sender As Object, e As EventArgs) Handles CmdPickImg.Click
        CmbDelPicIndex.Items.Clear()
        If PageGrid.Rows.Count = 0 Then
            MsgBox("请先添加待删除水印/图片的Pdf文档入列表！", vbExclamation, "消息")
            ' With an empty grid the user is prompted and the add-files handler runs instead.
            MenuSubAddFiles_Click(sender, e)
        Else
            CmdPickImg.Enabled = False
            Dim ifn As String = PageGrid.CurrentRow.Cells(3).Value & "/" & PageGrid.CurrentRow.Cells(1).Value & "." & PageGrid.CurrentRow.Cells(2).Value
            Dim doc As New Aspose.Pdf.Document(ifn)
            Dim cpg As Integer
            Dim tt As Integer = doc.Pages.Count
            cpg = NPrePage.Value
            ' Unlike the preview, only a page past the end is clamped to the last page.
            If cpg = 0 Or cpg > tt Then cpg = tt
            ' From here on, folder, saving and extraction errors are passed over.
            On Error Resume Next
            Directory.CreateDirectory(AppPath & "/DelPics")
            Dim imgPlacementAbsorber As New Aspose.Pdf.ImagePlacementAbsorber()
            imgPlacementAbsorber.Visit(doc.Pages(cpg))
            ' cpg is reused as a counter, so image n is saved as n.jpg and sits at list index n-1.
            cpg = 0
            Dim tPos As String = ""
            For Each placement As Aspose.Pdf.ImagePlacement In imgPlacementAbsorber.ImagePlacements
                cpg += 1
                Dim fs As New FileStream(AppPath & "/" & cpg & ".jpg", FileMode.Create)
                placement.Save(fs)
                fs.Close()
                ' Each image's rectangle is listed as LLX,LLY,URX,URY, each rounded down by Int.
                tPos = Int(placement.Rectangle.LLX) & "," & Int(placement.Rectangle.LLY) & "," & Int(placement.Rectangle.URX) & "," & Int(placement.Rectangle.URY)
                CmbDelPicIndex.Items.Add(tPos)
            Next
            doc.Dispose()
            If CmbDelPicIndex.Items.Count <> 0 Then
                MsgBox("本页面的待删除的图片拾取完毕！请稍后在下面的图片序号列表中预览并指定需要删除的指定图片的序号！", vbInformation, "消息")
                CmbDelPicIndex.SelectedIndex = 0
            Else
                MsgBox("本页面的不存在图片，请更换其他页面序号后再行预览拾取！", vbCritical, "消息")
            End If
            CmdPickImg.Enabled = True
        End If
        ' The index list is enabled only when at least one image was found.
        CmbDelPicIndex.Enabled = CmbDelPicIndex.Items.Count <> 0
    End Sub

    Private Sub NRotateAngle_ValueChanged(sender As Object, e As EventArgs) Handles NRotateAngle.ValueChanged
        ' If RotOpacityBitmap cannot be cloned, the error is recorded and the Err check skips all
        ' drawing.
        On Error Resume Next
        Dim LogoImg As Image = RotOpacityBitmap.Clone()
        If Err.Number = 0 And LogoImg IsNot Nothing Then
            If NRotateAngle.Value <> 0 Then
                ' Rotates by the negated angle. Opacity is applied only below 100 percent.
                LogoImg = ImageRotate(LogoImg, -NRotateAngle.Value)
            End If
            If NSYOpacity.Value < 100 Then LogoImg = SetOpacity(LogoImg, NSYOpacity.Value * 2.55)
            PCavas.Image = LogoImg.Clone()
            ' When CmbPdfWaters index is 1 and a preview is shown, PicFor is rebuilt from MyLogo
            ' with the same rotation and opacity.
            If CmbPdfWaters.SelectedIndex = 1 And PicPre.Visible Then
                LogoImg = MyLogo.Clone()
                If NRotateAngle.Value <> 0 Then
                    LogoImg = ImageRotate(LogoImg, -NRotateAngle.Value)
                End If
                If NSYOpacity.Value < 100 Then LogoImg = SetOpacity(LogoImg, NSYOpacity.Value * 2.55)
                PicFor.Image = LogoImg.Clone()
                PicFor.Refresh()
            End If

            LogoImg.Dispose()
            LogoImg = Nothing
        End If
    End Sub



End Class
