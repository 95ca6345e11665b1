' These are the form's event handlers for the file list grid and the PDF watermark and rotation
' panels. The grid handlers delete rows, clear the list, or write a copy count into a row, and
' keep the count label (LFilesList) as its Tag prefix followed by the row count. The watermark
' handlers enable controls and reset defaults to match the chosen mode, type, position and page
' range. Several handlers set another combo's SelectedIndex, which runs that combo's
' SelectedIndexChanged handler when the index changes, so the values left at the end depend on
' that order. The rotation preview renders page 1 of the current row's PDF with Aspose.Pdf,
' rotates it, and shows it in PicPre.
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub MenuOpsDelFiles_Click(sender As Object, e As EventArgs) Handles MenuOpsDelFiles.Click
        If PageGrid.Rows.Count = 0 Then
            Beep()
            Exit Sub
        End If
        ' Button flags vbOKCancel (1) and vbAbortRetryIgnore (2) add up to 3, the Yes/No/Cancel
        ' set, which is why the loop tests vbYes and vbNo. Yes deletes highlighted rows and No
        ' deletes rows with √ in column 0.
        ResultCode = MsgBox("是——删除列表中蓝色高亮选中的文件记录" & vbCrLf & "否——删除列表头打√的文件记录",
                    vbCritical + vbOKCancel + vbQuestion + vbMsgBoxSetForeground + vbDefaultButton2 + vbAbortRetryIgnore, "消息")
        ' Cancel leaves before SetControlsState(True), so the controls are never switched without
        ' the matching False call at the end.
        If ResultCode = vbCancel Then Exit Sub
        SetControlsState(True)
        ' The loop runs from the last row to the first, so RemoveAt(i) only shifts rows that have
        ' already been checked.
        For i = PageGrid.Rows.Count - 1 To 0 Step -1
            ' On Yes, only a highlighted row is removed. On No, only the √ test applies.
            If PageGrid.Rows(i).Selected And ResultCode = vbYes Then
                On Error Resume Next
                PageGrid.Rows.RemoveAt(i)
                ' The label is rebuilt after each removal, as its Tag prefix followed by the
                ' remaining row count.
                LFilesList.Text = LFilesList.Tag & PageGrid.Rows.Count
            Else
                If ResultCode = vbNo AndAlso PageGrid.Rows(i).Cells(0).Value = "√" Then
                    On Error Resume Next
                    PageGrid.Rows.RemoveAt(i)
                    LFilesList.Text = LFilesList.Tag & PageGrid.Rows.Count
                End If
            End If
            ' DoEvents lets the grid and label repaint while a long list is processed.
            Application.DoEvents()
        Next
        MsgBox("选中的记录删除处理完毕！", vbInformation + vbMsgBoxSetForeground, "消息")
        SetControlsState(False)
    End Sub

    ''' <summary>
    ''' Only position index 13 allows manual X/Y coordinates and the preview.
    ''' </summary>
    Private Sub CmbPdfWaterPos_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbPdfWaterPos.SelectedIndexChanged
        NWaterPosX.Enabled = CmbPdfWaterPos.SelectedIndex = 13
        NWaterPosY.Enabled = CmbPdfWaterPos.SelectedIndex = 13
        CmdWaterPre.Enabled = CmbPdfWaterPos.SelectedIndex = 13
        NPrePage.Enabled = CmbPdfWaterPos.SelectedIndex = 13

        ' Indices 10 to 12 force flat small text: no rotation, no text-only option, size 10, black
        ' and full opacity. Any other index restores 45°, size 80 and 50% opacity, but leaves the
        ' colour as it is.
        If CmbPdfWaterPos.SelectedIndex >= 10 And CmbPdfWaterPos.SelectedIndex <= 12 Then
            ChSYTextOnly.Checked = False
            NRotateAngle.Value = 0
            NRotateAngle.Enabled = False
            ChSYTextOnly.Enabled = False
            NWaterFontSize.Value = 10
            PicWaterColor.BackColor = Color.Black
            NSYOpacity.Value = 100
        Else
            ChSYTextOnly.Enabled = True
            NRotateAngle.Enabled = True
            NRotateAngle.Value = 45
            NWaterFontSize.Value = 80
            NSYOpacity.Value = 50
        End If
    End Sub

    Private Sub NImgCoupleRow_ValueChanged(sender As Object, e As EventArgs) Handles NImgCoupleRow.ValueChanged

    End Sub

    Private Sub PageGrid_MouseUp(sender As Object, e As MouseEventArgs) Handles PageGrid.MouseUp
        ' A right click clears the list after OK and resets the count label to the prefix plus 0.
        If PageGrid.Rows.Count > 0 And e.Button = Windows.Forms.MouseButtons.Right Then
            ResultCode = MsgBox("清空列表？", vbCritical + vbOKCancel + vbQuestion + vbDefaultButton2, "消息")
            If ResultCode = vbOK Then
                PageGrid.Rows.Clear()
                CmdWaterPre.Tag = ""
                CmdWaterPre.Tag = ""
                LFilesList.Text = LFilesList.Tag & 0
            End If
        ElseIf PageGrid.Rows.Count > 0 And e.Button = Windows.Forms.MouseButtons.Middle Then
            If ChCustomCopies.Checked And CmbFunction.SelectedIndex = 4 Then
                PageGrid.CurrentRow.Cells(6).Value = NPrintCopies.Value
            End If
        End If
    End Sub

    Private Sub CmbPdfWaters_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbPdfWaters.SelectedIndexChanged
        CmdWaterAdd.Enabled = CmbPdfWaters.SelectedIndex = 2 Or CmbPdfWaters.SelectedIndex = 3 Or CmbPdfWaters.SelectedIndex = 5

        CmbPdfPairedWater.Items.Clear() : CmdWaterAdd.Text = "+..."
        CmbPdfPairedWater.Enabled = CmbPdfWaters.SelectedIndex = 2 Or CmbPdfWaters.SelectedIndex = 3 Or CmbPdfWaters.SelectedIndex = 5
        CmbWaterText.SelectedIndex = -1 : CmbWaterText.Enabled = CmbPdfWaters.SelectedIndex = 0 Or CmbPdfWaters.SelectedIndex = 4

        ' Setting position 4 runs its handler, which applies the non-flat defaults. Setting page
        ' range 0 disables the explicit page number.
        CmbPdfWaterPages.SelectedIndex = 0 : CmbWaterText.SelectedIndex = 0 : CmbPdfWaterPos.SelectedIndex = 4

        ' The index is turned into its decimal text and searched for in the string, so index 2
        ' gives "2", which matches, and -1 gives "-1", which does not. Text controls need index 0,
        ' 2, 4 or 5 and add mode. Image controls need 1, 3, 4 or 6.
        NWaterFontSize.Enabled = "0245".Contains(CmbPdfWaters.SelectedIndex) And RPdfWaterAdd.Checked
        CmbWaterText.Enabled = NWaterFontSize.Enabled
        LPicSY.Enabled = "1346".Contains(CmbPdfWaters.SelectedIndex) And RPdfWaterAdd.Checked

        CmbPdfWaterPos2.Enabled = CmbPdfWaters.SelectedIndex = 4 And RPdfWaterAdd.Checked
        PicPre.Visible = False

        CmbWaterFontname.Text = "微软雅黑" : CmbWaterFontname.Enabled = NWaterFontSize.Enabled
        ChB.Enabled = CmbWaterFontname.Enabled
        PicWaterColor.Enabled = CmbWaterFontname.Enabled
        PicWaterColor.BackColor = Color.Black : ChB.Checked = False

        ChSYTextOnly.Enabled = True
        ' A type whose text contains "定制)" is not allowed. The code resets to index 0, which runs
        ' this handler again, and beeps.
        If CmbPdfWaters.Text.Contains("定制)") Then
            CmbPdfWaters.SelectedIndex = 0 : Beep()
        End If
        LWaterPre.Visible = False
        PicFor.Visible = False
        CmbPdfWaterPages.SelectedIndex = 0
        NRotateAngle.Value = 0 '方向角度
        NSYOpacity.Value = 50
        NWaterFontSize.Value = 80
        TDelWaterText.Enabled = CmbWaterText.Enabled
        If TDelWaterText.Enabled Then TDelWaterText.SelectAll() : TDelWaterText.Focus()
        ChSYTextOnly.Enabled = RPdfWaterAdd.Checked And CmbWaterText.Enabled
        ChSYTextOnly.Checked = False
        ' Values set again below override the earlier assignments, so the angle ends at 45 and
        ' CmbWaterText ends at index 0.
        NRotateAngle.Value = 45 '方向角度
        NSYOpacity.Value = 50
        If CmbPdfWaters.SelectedIndex = 1 Then ChSYTextOnly.Enabled = False
        TDelWaterText.Enabled = CmbPdfWaters.SelectedIndex = 0 Or CmbPdfWaters.SelectedIndex = 4
        ' Types 3 and 6 turn the image label off again, even though "1346" enabled it above.
        If CmbPdfWaters.SelectedIndex = 3 Or CmbPdfWaters.SelectedIndex = 6 Then LPicSY.Enabled = False
        CmbWaterText.SelectedIndex = 0
        ' Types 2 to 6 end with the text combo disabled, whatever was set earlier.
        If CmbPdfWaters.SelectedIndex >= 2 And CmbPdfWaters.SelectedIndex <= 6 Then CmbWaterText.Enabled = False
        If CmbPdfWaters.SelectedIndex = 6 Then CmbPdfPairedWater.Enabled = True : CmdWaterAdd.Enabled = True
    End Sub

    ''' <summary>
    ''' Switching into removal mode selects watermark type 1 and locks rotation and opacity.
    ''' Unchecking does not unlock them; the add-mode handler does that.
    ''' </summary>
    Private Sub RPdfWaterRemoval_CheckedChanged(sender As Object, e As EventArgs) Handles RPdfWaterRemoval.CheckedChanged
        CmbDelWater.SelectedIndex = 0
        CmbDelWater.Enabled = RPdfWaterRemoval.Checked
        LWaterPre.Visible = False
        PicFor.Visible = False
        CmbPdfWaters.SelectedIndex = 1
        CmbPdfWaterPages.SelectedIndex = 0
        ChSYTextOnly.Checked = False
        ChSYTextOnly.Enabled = RPdfWaterAdd.Checked And CmbWaterText.Enabled
        If RPdfWaterRemoval.Checked Then NRotateAngle.Enabled = False : NSYOpacity.Enabled = False
    End Sub

    Private Sub RPdfWaterAdd_CheckedChanged(sender As Object, e As EventArgs) Handles RPdfWaterAdd.CheckedChanged
        CmbPdfWaters.Enabled = RPdfWaterAdd.Checked
        CmbPdfWaterPos.Enabled = RPdfWaterAdd.Checked
        CmbWaterText.Enabled = RPdfWaterAdd.Checked
        ChWaterRotate.Enabled = RPdfWaterAdd.Checked
        ChWaterOpacity.Enabled = RPdfWaterAdd.Checked

        CmbPdfWaterPos.SelectedIndex = 4
        LWaterPre.Visible = False
        PicFor.Visible = False
        CmbPdfWaters.SelectedIndex = 0

        CmbPdfWaterPages.SelectedIndex = 0
        NWaterFontSize.Value = 80

        ChSYTextOnly.Enabled = RPdfWaterAdd.Checked And CmbWaterText.Enabled
        ChSYTextOnly.Checked = False
        NRotateAngle.Value = 45 '方向角度
        NSYOpacity.Value = 50
        ' Rotation and opacity are only re-enabled here; disabling them is left to the removal
        ' handler.
        If RPdfWaterAdd.Checked Then NRotateAngle.Enabled = True : NSYOpacity.Enabled = True
    End Sub

    Private Sub CmbPdfWaterPages_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbPdfWaterPages.SelectedIndexChanged
        ' Only range option 6 uses an explicit page number, and the number is reset to 1 on every
        ' change.
        NPdfWaterPage.Enabled = CmbPdfWaterPages.SelectedIndex = 6 : NPdfWaterPage.Value = 1
    End Sub

    Private Sub CmdRotatePre_Click(sender As Object, e As EventArgs) Handles CmdRotatePre.Click 'Pdf旋转预览
        If PageGrid.Rows.Count = 0 Then Beep() : Exit Sub
        ' The button stays disabled while rendering, so a second click cannot start another
        ' render.
        CmdRotatePre.Enabled = False
        ' The path is built as folder (column 3) + "/" + name (column 1) + ".pdf".
        Dim TWaterFile As String = PageGrid.CurrentRow.Cells(3).Value & "/" & PageGrid.CurrentRow.Cells(1).Value & ".pdf"
        Dim doc As New Aspose.Pdf.Document(TWaterFile)
        Dim stream As New MemoryStream
        ' Page 1's size is stored as whole numbers and then fitted into PreW×PreH keeping the
        ' ratio r. For a 595×842 page with PreW 400, PH becomes 400/0.7067 ≈ 566. If PreH were
        ' 500, this gives PH 500 and PW ≈ 353.
        Dim PW As Integer = doc.Pages(1).PageInfo.Width
        Dim PH As Integer = doc.Pages(1).PageInfo.Height
        Dim r As Single = PW / PH
        If PW > PreW Then PW = PreW : PH = PW / r
        If PH > PreH Then PH = PreH : PW = PH * r

        Dim resolution As New Aspose.Pdf.Devices.Resolution(300)
        Dim jpegDevice As New Aspose.Pdf.Devices.JpegDevice(PW, PH, resolution, 90)
        jpegDevice.Process(doc.Pages(1), stream)
        ' The stream is rewound so Image.FromStream reads the JPEG from its first byte.
        stream.Position = 0
        Dim rawImage As Image = Image.FromStream(stream)
        Dim srcImage As Image = DrawRatateRect(rawImage, NPdfPageRotate.Value)
        rawImage.Dispose()
        ' The old image is disposed only after PicPre holds the clone, so the box never shows a
        ' disposed image.
        Dim oldImage As Image = PicPre.Image
        PicPre.Image = srcImage.Clone() : PicPre.Refresh() : srcImage.Dispose() : srcImage = Nothing
        If oldImage IsNot Nothing Then oldImage.Dispose()
        doc.Dispose() : stream.Dispose()
        PicPre.Visible = True
        LHidePre.Visible = True
        CmdRotatePre.Enabled = True
    End Sub

    Private Sub NPdfPageRotate_ValueChanged(sender As Object, e As EventArgs) Handles NPdfPageRotate.ValueChanged
        ' A direct call does not check Enabled, so the preview renders at every angle. The button
        ' is set after it, so it stays disabled at 0.
        CmdRotatePre_Click(sender, e)
        CmdRotatePre.Enabled = NPdfPageRotate.Value <> 0
    End Sub

    Private Sub LHidePre_Click(sender As Object, e As EventArgs) Handles LHidePre.Click
        PicPre.Visible = False
        LHidePre.Visible = False
        LWaterPre.Visible = False
        PicFor.Visible = False
    End Sub

    ''' <summary>
    ''' Choosing a preset rotation hides any preview and clears the any-angle option.
    ''' </summary>
    Private Sub CmbPdfPageRotate_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbPdfPageRotate.SelectedIndexChanged
        PicPre.Visible = False
        LHidePre.Visible = False
        ChRotateAnyAngle.Checked = False
    End Sub

End Class
