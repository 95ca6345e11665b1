' Resizes bitmaps and builds QR code images that can be saved to disk, and handles the settings
' controls that decide what is extracted from PDFs and how results are saved. GenerateQREncoder
' encodes the text, scales it through ZoomImage and, when a path is given, keeps retrying the save
' after a disk-full error until the user cancels or the print run is aborted. The event handlers
' keep dependent controls consistent: turning an option on or off enables, disables or resets the
' controls that only make sense with it. Several handlers set other controls' Checked or
' SelectedIndex values, which raises those controls' own change events in turn.
Imports System.Drawing.Imaging
Imports Aspose.Pdf.Generator
Imports Aspose.Pdf
Imports Aspose.Pdf.Text
Imports Aspose.Imaging
Imports Aspose.Imaging.FileFormats.Tiff.Enums
Imports ThoughtWorks.QRCode.Codec
Imports ThoughtWorks.QRCode.Codec.QRCodeEncoder
Imports System.Runtime.InteropServices
Imports System.Data.OleDb

Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' If Img is given, ImageFile is ignored. The result is always a new W by H bitmap built with
    ''' the Bitmap(Image, Width, Height) constructor, so the source image is left unchanged.
    ''' </summary>
    Private Function ZoomImage(ByVal Img As Bitmap, ByVal W As Integer, ByVal H As Integer, Optional ImageFile As String = "") As Bitmap
        Dim TargetImg As Bitmap

        If Img Is Nothing And ImageFile <> "" Then
            Img = Bitmap.FromFile(ImageFile)

        End If

        TargetImg = New Bitmap(Img, W, H)
        Return TargetImg
    End Function
    ''' <summary>
    ''' The encoder uses byte mode, scale 3, version 2 and the lowest (L) error correction. The text
    ''' is encoded as UTF-8, so non-ASCII text such as Chinese uses several bytes per character.
    ''' </summary>
    Private Function GenerateQREncoder(ByVal TextForQRCode As String, ByVal W As Integer, ByVal H As Integer, Optional OutputPath As String = "") As Bitmap
        Dim EncodeQR As QRCodeEncoder = New QRCodeEncoder()

        EncodeQR.QRCodeEncodeMode = ENCODE_MODE.BYTE
        EncodeQR.QRCodeScale = 3
        EncodeQR.QRCodeVersion = 2
        EncodeQR.QRCodeErrorCorrect = ThoughtWorks.QRCode.Codec.QRCodeEncoder.ERROR_CORRECTION.L
        Dim EncodedImg As Bitmap = EncodeQR.Encode(TextForQRCode, System.Text.Encoding.UTF8)
        ' Assigning to the function name sets the return value. The scaled copy does not depend on
        ' EncodedImg, so the raw encoder output can be disposed right away.
        GenerateQREncoder = ZoomImage(EncodedImg, W, H)
        EncodedImg.Dispose()
        If OutputPath <> "" Then
            Do
                ' Because of Resume Next, a failed Save does not throw; Err.Number is checked
                ' instead.
                On Error Resume Next
                GenerateQREncoder.Save(OutputPath)
                ' Error 61 is the VB runtime's disk-full error. The prompt names the drive by the
                ' first character of the path, so for "D:\qr.png" it reports drive D. Any other
                ' error ends the loop without a prompt.
                If Err.Number = 61 And GetPrintingInfos.Abort = False Then
                    ResultCode = MsgBox(OutputPath.Substring(0, 1) + "盘磁盘空间不足，请释放磁盘空间之后重试保存！", MsgBoxStyle.Exclamation + MsgBoxStyle.OkCancel + MsgBoxStyle.DefaultButton1, "消息")


                    ' OK retries the save, and Cancel gives up on it. The loop also stops as soon
                    ' as GetPrintingInfos.Abort is set.
                    If ResultCode = DialogResult.Cancel Then
                        Exit Do
                    End If
                End If
            Loop While Err.Number = 61 And GetPrintingInfos.Abort = False

        End If
    End Function


    Private Sub ChFilterQRCode_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChFilterQRCode.CheckedChanged
        If ChFilterQRCode.Checked Then
            ' Cancel is the default button. Cancelling unchecks the box, which raises this handler
            ' again, but the unchecked path does nothing.
            ResultCode = MsgBox("启用过滤二维码图片的功能，将会大大降低处理速度，如果Pdf文件中不会存在二维码图片，请勿启用！", MsgBoxStyle.OkCancel + MsgBoxStyle.Exclamation + MsgBoxStyle.DefaultButton2, "消息")
            If ResultCode = DialogResult.Cancel Then
                ChFilterQRCode.Checked = False
            End If
        End If
    End Sub



    Private Sub ChSaveInSameFold_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChSaveInSameFold.CheckedChanged
        ChSaveAs.Enabled = Not ChSaveInSameFold.Checked
        ChSaveAs.Checked = Not ChSaveInSameFold.Checked
    End Sub

    ''' <summary>
    ''' Data extraction excludes picture, audio and video extraction. Resetting CmbDataPattern to
    ''' index 0 raises its handler only if the index actually changes. Since audio and video are
    ''' cleared first, checking this box always leaves CmbDrawRenameMode disabled.
    ''' </summary>
    Private Sub ChDrawData_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChDrawData.CheckedChanged
        If ChDrawData.Checked Then
            ChDrawPics.Checked = False
            ChDrawAudios.Checked = False
            ChDrawVideos.Checked = False
        End If
        CmbPageData.SelectedIndex = 0
        CmbPageData.Enabled = ChDrawData.Checked
        ChEachPage.Checked = False
        ChEachPage.Enabled = ChDrawData.Checked
        TDrawDataPattern.Enabled = ChDrawData.Checked
        CmbDataPattern.SelectedIndex = 0
        CmbDataPattern.Enabled = ChDrawData.Checked
        If TDrawDataPattern.Enabled Then
            TDrawDataPattern.SelectAll()
            TDrawDataPattern.Focus()
        End If
        ChSaveAsXls.Checked = False
        ChSaveAsXls.Enabled = ChDrawData.Checked
        CmbDrawRenameMode.Enabled = ChDrawAudios.Checked Or ChDrawVideos.Checked
    End Sub

    Private Sub ChEachPage_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChEachPage.CheckedChanged
        ' The page selector is used only while data extraction is on and per-page mode is off.
        CmbPageData.Enabled = (ChEachPage.Checked = False) And ChDrawData.Checked
    End Sub

    Private Sub CmbDataPattern_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbDataPattern.SelectedIndexChanged
        ' The pattern box is editable only for index 0, where the pattern is user-entered and
        ' restored from Tag, and for index 7. The first-value option and the table coordinates are
        ' switched off here and turned back on only by their own cases.
        TDrawDataPattern.Enabled = ((CmbDataPattern.SelectedIndex = 0) Or (CmbDataPattern.SelectedIndex = 7)) And ChDrawData.Checked
        ChDrawDataFirstValue.Checked = False
        ChDrawDataFirstValue.Enabled = False
        NTableNo.Enabled = False
        NTableRowNo.Enabled = False
        NTableColNo.Enabled = False
        Select Case CmbDataPattern.SelectedIndex
            Case 0
                TDrawDataPattern.Text = TDrawDataPattern.Tag
                ChDrawDataFirstValue.Enabled = True
            Case 1
                TDrawDataPattern.Text = "\b[A-Za-z0-9._%+-]+@[A-Za-z0-9.-]+\.[A-Z|a-z]{2,}\b|\w+([-+.]\w+)*@\w+([-.]\w+)* .w+([-.]\w+)*"
            Case 2
                TDrawDataPattern.Text = "[a-zA-Z]+://[^\s]+"
            Case 3
                TDrawDataPattern.Text = "\d{10,}|\d{10}|0\d{2}([\- ])?\d{8}|0\d{3}([\- ])?\d{7,8}|0\d{9,10}"
            Case 4
                TDrawDataPattern.Text = "(qq|QQ|扣扣)?\d{5,13}"
            Case 5
                ' This pattern matches 17 digits that do not start with 0, followed by a digit or
                ' X.
                TDrawDataPattern.Text = "[1-9][0-9]{16}[0-9X]"
            Case 6
                TDrawDataPattern.Text = "(https\:\/\/|http\:\/\/|ftp\:\/\/)?([a-zA-Z0-9]+)\.([a-zA-Z0-9]+)(\.[a-zA-Z0-9]+)?(\/[^\s\,，；; ]+)?"
            Case 7
                TDrawDataPattern.Text = "2|3|4|5|6|7"
                TDrawDataPattern.SelectAll()
                TDrawDataPattern.Focus()
            Case 8
                NTableNo.Enabled = True
                NTableRowNo.Enabled = True
                NTableColNo.Enabled = True
                ' These evaluate to table 1, row 2, column 2. The "*" pattern means the whole
                ' table cell rather than a regex.
                NTableNo.Value = (2 / 2)
                NTableRowNo.Value = (4 / 2)
                NTableColNo.Value = (4 / 2)
                TDrawDataPattern.Text = "*"
                MsgBox("本功能只针对非扫描图片型的表格数据的提取！", MsgBoxStyle.Exclamation + MsgBoxStyle.DefaultButton1, "消息")
            Case Else
                MsgBox("本功能尚未开通，有特别的需求，请报告定制！", MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton1, "消息")
                ' Setting the index back to 0 raises this handler again, which restores the Tag
                ' pattern before this call finishes.
                CmbDataPattern.SelectedIndex = 0
        End Select
        If CmbDataPattern.SelectedIndex = 0 Then
            TDrawDataPattern.SelectAll()
            TDrawDataPattern.Focus()
        End If
    End Sub

    Private Sub MenuDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDel.Click
        Dim SW As Byte
        Dim Rcx As Integer

        ' An empty list can only be acted on in print mode (index 4). In any other mode an empty
        ' list would make RemoveAt(-1) fail.
        If ListBox1.Items.Count = 0 And CmbFunction.SelectedIndex <> 4 Then
            Exit Sub
        End If
        If CmbFunction.SelectedIndex = 4 Then
            ResultCode = MsgBox("删除当前打印机中的所有打印作业？", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "消息")
            If ResultCode = vbYes Then
                ' The code treats a nonzero result from the purge call as success. It then hides
                ' the pause and resume items and sets Abort, which also ends any pending disk-full
                ' retry loop in GenerateQREncoder.
                Rcx = SetPrinter(GetPrintingInfos.ThisPrinterHanlde, 0, SW, GetPrintingInfos.PRINTER_CONTROL_PURGE)

                If Rcx <> 0 Then
                    MenuPause.Visible = False
                    MenuResume.Visible = False
                    GetPrintingInfos.Abort = True
                End If
            End If
            Exit Sub
        End If

        ResultCode = MsgBox("删除列表中最后一个重复提取的音频？", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "消息")
        If ResultCode = vbYes Then
            MenuDel.Visible = False
            ' Only the last entry is removed, and the menu item is hidden, so each confirmation
            ' removes at most one entry.
            ListBox1.Items.RemoveAt(ListBox1.Items.Count - 1)
        End If
    End Sub


    Private Sub ChDrawDataFirstValue_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChDrawDataFirstValue.CheckedChanged
        ' NBrackets goes back to 1 whenever the option is toggled, so a disabled spinner never
        ' keeps an old value.
        NBrackets.Value = 1
        NBrackets.Enabled = ChDrawDataFirstValue.Checked
    End Sub

    Private Sub CmbPageData_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbPageData.SelectedIndexChanged

    End Sub

    Private Sub MenuNextFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuNextFile.Click
        ResultCode = MsgBox("终止人工提取Pdf中的音频？", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "消息")
        If ResultCode = MsgBoxResult.No Then
            Exit Sub
        End If
        ' Confirming only hides the menu item; this handler does nothing else.
        MenuNextFile.Visible = False

    End Sub


    Private Sub ChSaveInsitu_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChSaveInsitu.CheckedChanged
        ' When saving in place, keeping the directory structure does not apply, so it is cleared
        ' and locked.
        ChKeepDir.Checked = False
        ChKeepDir.Enabled = Not ChSaveInsitu.Checked
    End Sub

    ''' <summary>
    ''' Image-to-PDF mode excludes merging from pictures. The menu captions show which file types
    ''' the list accepts, and Tag holds the default captions.
    ''' </summary>
    Private Sub ChPdfImage_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChPdfImage.CheckedChanged
        If ChPdfImage.Checked Then
            ChPdfMergeFromPics.Checked = False
        End If
        If ChPdfMergeFromPics.Checked Then
            MenuSubAddFiles.Text = "添加图片文件入列表(&A)..."
            MenuSubReadFiles.Text = "读取图片文件入列表(&R)..."
        ElseIf ChPdfImage.Checked Then
            MenuSubAddFiles.Text = "添加图片或Pdf文件入列表(&A)..."
            MenuSubReadFiles.Text = "读取图片或Pdf文件入列表(&R)..."
        Else
            MenuSubAddFiles.Text = MenuSubAddFiles.Tag
            MenuSubReadFiles.Text = MenuSubReadFiles.Tag
        End If
        ' Any mode change drops the A, B and C file lists, resets their counters to zero, clears
        ' the page grid and the watermark preview Tag. This way, files chosen under the previous
        ' mode are not carried over.
        CmbAPdfList.Items.Clear()
        CmbBPdfList.Items.Clear()
        CmbCPdfList.Items.Clear()
        CmdAPdf.Text = "+...0"
        CmdBPdf.Text = "+...0"
        CmdCPdf.Text = "+...0"
        PageGrid.Rows.Clear()
        CmdWaterPre.Tag = ""
    End Sub

End Class
