' Handles the form's events for PDF page operations and printing, turning each choice into which
' controls are enabled and visible and what preset text they hold. CmbPageHandle picks the page
' operation and rebuilds CmbSplitPdf's item list. That rebuild raises
' CmbSplitPdf_SelectedIndexChanged, which sets the split spinners and the page-range box
' TPdfToImagesRange. Many handlers set another control's Checked or SelectedIndex, which runs that
' control's handler in turn, so the order of assignments decides the final state. The print
' handlers fill the printer lists, set presets in the page-range text, and manage per-file copies
' in column 6 of PageGrid.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub CmbPageHandle_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbPageHandle.SelectedIndexChanged
        ' Every option goes back to its default first, so nothing from the previous operation is
        ' left behind. The Select Case below then turns on only what the chosen operation uses.
        PicPre.Visible = False
        LHidePre.Visible = False
        NQuality.Value = 80
        NQuality.Enabled = (CmbPageHandle.SelectedIndex = 0)
        CmbPdfToImageType.SelectedIndex = 0
        NPdfToImageDPI.Value = 300
        NPdfToImageDPI.Enabled = (CmbPageHandle.SelectedIndex = 0)
        ' Setting Checked runs ChPdfToImagesAll_CheckedChanged only when the value changes. That
        ' handler also sets the range text and CmbSplitPdf, and the lines that follow here
        ' overwrite part of its work.
        ChPdfToImagesAll.Checked = True
        ChPdfToImagesAll.Enabled = (CmbPageHandle.SelectedIndex = 0)
        ChDrawAllToOne.Checked = False
        ChDrawAllToOne.Enabled = (CmbPageHandle.SelectedIndex = 1)
        CmbPdfToImageType.Enabled = (CmbPageHandle.SelectedIndex = 0)
        CmbSplitPdf.SelectedIndex = 0
        CmbSplitPdf.Enabled = (CmbPageHandle.SelectedIndex = 1 Or CmbPageHandle.SelectedIndex = 0)
        CmbPdfInsert.Visible = (CmbPageHandle.SelectedIndex = 4)
        LScrPdfFrom.Enabled = (CmbPageHandle.SelectedIndex = 4)
        NPdfInsertStart.Enabled = (CmbPageHandle.SelectedIndex = 4)
        NPdfInsertEnd.Enabled = (CmbPageHandle.SelectedIndex = 4)
        TPdfToImagesRange.Enabled = Not ChPdfToImagesAll.Checked And (CmbPageHandle.SelectedIndex = 1 Or CmbPageHandle.SelectedIndex = 0)
        ChSaveAs.Enabled = True
        ChSaveAs.Checked = True
        CmbPdfInsert.Visible = False
        CmbPageCopy.Enabled = False
        ' Tag holds the default range text, which is restored each time the operation changes.
        TPdfToImagesRange.Text = TPdfToImagesRange.Tag
        ' The memo box and its label are hidden only for page copy (index 6).
        TPdfMemo.Visible = Not (CmbPageHandle.SelectedIndex = 6)
        Label9.Visible = TPdfMemo.Visible
        ChToLongImage.Checked = False
        ChToLongImage.Enabled = False
        ChKeepSplit.Checked = False
        ChKeepSplit.Enabled = False
        ChAutoTrim.Enabled = False
        ChAutoTrim.Checked = False
        CmbPdfPageRotate.SelectedIndex = 0
        ' Index 7 has no Case below. Its only effect is to enable the rotation controls here.
        CmbPdfPageRotate.Enabled = (CmbPageHandle.SelectedIndex = 7)
        ChRotateAnyAngle.Checked = False
        ChRotateAnyAngle.Enabled = (CmbPageHandle.SelectedIndex = 7)

        ChInsertUpdateDatetime.Checked = False
        ChInsertUpdateDatetime.Enabled = False

        Select Case CmbPageHandle.SelectedIndex
            ' Convert PDF pages to images. The nine split modes are listed, and only the first
            ' one, custom pages, can be used until "all pages" is unchecked.
            Case 0 'Pdf转换图片
                ChSaveAs.Enabled = False
                ChPdfToImagesAll.Enabled = True
                ' Clearing the items and then selecting index 0 runs
                ' CmbSplitPdf_SelectedIndexChanged against the new list. The lines after that call
                ' then override what it enabled.
                CmbSplitPdf.Items.Clear()
                CmbSplitPdf.Items.Add("自定义转换页面")
                CmbSplitPdf.Items.Add("转换首页")
                CmbSplitPdf.Items.Add("转换尾页")
                CmbSplitPdf.Items.Add("转换奇数页")
                CmbSplitPdf.Items.Add("转换偶数页")
                CmbSplitPdf.Items.Add("横向平均分割n次(n>0)")
                CmbSplitPdf.Items.Add("纵向平均分割n次(n>0)")
                CmbSplitPdf.Items.Add("平均分割为n行×m列")
                CmbSplitPdf.Items.Add("非平均分割为n行×m列(未开通，须定制)")
                CmbSplitPdf.SelectedIndex = 0
                TPdfToImagesRange.Enabled = False
                CmbSplitPdf.Enabled = False
                ChToLongImage.Enabled = True
                ' At this point CmbSplitPdf.SelectedIndex is 0, so with operation 0 this comes out
                ' True. The line above is only an intermediate value.
                ChToLongImage.Enabled = (CmbPageHandle.SelectedIndex = 0 And (CmbSplitPdf.SelectedIndex = 0 Or CmbSplitPdf.SelectedIndex = 3 Or CmbSplitPdf.SelectedIndex = 4 Or ChPdfToImagesAll.Checked))
                ChAutoTrim.Enabled = True
            ' Extract pages. Conversion to images is meaningless here, so "all pages" is cleared
            ' and the user must pick pages by mode or by range.
            Case 1 'Pdf页面抽取
                ChSaveAs.Enabled = False
                ChPdfToImagesAll.Enabled = False
                ChPdfToImagesAll.Checked = False
                CmbSplitPdf.Items.Clear()
                CmbSplitPdf.Items.Add("自定义抽提页面")
                CmbSplitPdf.Items.Add("抽提首页")
                CmbSplitPdf.Items.Add("抽提尾页")
                CmbSplitPdf.Items.Add("抽提奇数页")
                CmbSplitPdf.Items.Add("抽提偶数页")
                CmbSplitPdf.Items.Add("抽提非空白页")
                CmbSplitPdf.Items.Add("抽提横向页")
                CmbSplitPdf.Items.Add("抽提竖向页")
                CmbSplitPdf.SelectedIndex = 0
                TPdfToImagesRange.Enabled = True
                CmbSplitPdf.Enabled = True
            ' Delete pages. The list matches extraction, except that item 5 removes blank pages
            ' instead of keeping non-blank ones.
            Case 2 'Pdf页面删除
                CmbSplitPdf.Items.Clear()
                CmbSplitPdf.Items.Add("自定义删除页面")
                CmbSplitPdf.Items.Add("删除首页")
                CmbSplitPdf.Items.Add("删除尾页")
                CmbSplitPdf.Items.Add("删除奇数页")
                CmbSplitPdf.Items.Add("删除偶数页")
                CmbSplitPdf.Items.Add("删除空白页")
                CmbSplitPdf.Items.Add("删除横向页")
                CmbSplitPdf.Items.Add("删除竖向页")
                CmbSplitPdf.SelectedIndex = 0
                TPdfToImagesRange.Enabled = True
                CmbDrawSpecial.Enabled = True
                ChPdfToImagesAll.Checked = False
                CmbSplitPdf.Enabled = True
            ' Split the document. Item 4 is "+n" (groups of n pages), item 5 is n equal documents,
            ' item 6 is a size cap of n MB, and items 7 to 9 cut pages into strips or a grid.
            Case 3 'Pdf分拆
                CmbSplitPdf.Items.Clear()
                CmbSplitPdf.Items.Add("自定义分拆页面")

                CmbSplitPdf.Items.Add("分拆每一页")
                CmbSplitPdf.Items.Add("分拆奇数页")
                CmbSplitPdf.Items.Add("分拆偶数页")
                CmbSplitPdf.Items.Add("+n(按每n页1组拆分)")
                CmbSplitPdf.Items.Add("n(平均拆分为n个文档)")
                CmbSplitPdf.Items.Add("平均拆分为每个文档不大于nMb")
                CmbSplitPdf.Items.Add("横向平均分割n次(n>0)")
                CmbSplitPdf.Items.Add("纵向平均分割n次(n>0)")
                CmbSplitPdf.Items.Add("平均分割为n行×m列")
                CmbSplitPdf.Items.Add("裁剪四周的白边(未开通，须定制)")
                ChPdfToImagesAll.Checked = False
                CmbSplitPdf.SelectedIndex = 0
                TPdfToImagesRange.Enabled = True
                CmbSplitPdf.Enabled = True
            ' Insert pages. CmbPdfInsert replaces CmbSplitPdf as the mode list, and the split
            ' count stays off until CmbPdfInsert_SelectedIndexChanged enables it for modes 10 and
            ' 11.
            Case 4 'Pdf插入
                CmbPdfInsert.Visible = True
                NPdfSplitN.Enabled = False
                TPdfToImagesRange.Enabled = True
                ChInsertUpdateDatetime.Enabled = True
            ' Replace pages. The source-PDF label and the start and end spinners are re-enabled,
            ' because they say which pages of the other file are used.
            Case 5 '页面替换
                CmbSplitPdf.Items.Clear()
                CmbSplitPdf.Items.Add("自定义替换页面")
                CmbSplitPdf.Items.Add("替换首页")
                CmbSplitPdf.Items.Add("替换尾页")
                CmbSplitPdf.Items.Add("替换首尾页")
                CmbSplitPdf.Items.Add("替换奇数页")
                CmbSplitPdf.Items.Add("替换偶数页")
                CmbSplitPdf.Items.Add("替换指定页")
                CmbSplitPdf.SelectedIndex = 0
                LScrPdfFrom.Enabled = True
                NPdfInsertStart.Enabled = True
                NPdfInsertEnd.Enabled = True
                CmbPdfInsert.Visible = False
                ChPdfToImagesAll.Checked = False
                CmbSplitPdf.Enabled = True
            ' Setting SelectedIndex runs CmbPageCopy_SelectedIndexChanged after Enabled is True,
            ' so that handler's guard lets it set the range box.
            Case 6 '页面复制
                CmbPageCopy.Enabled = True
                CmbPageCopy.SelectedIndex = 0
        End Select
    End Sub

    ''' <summary>
    ''' Unchecking "all pages" resets the split mode to custom. It also opens the range box with a
    ''' sample value that shows the syntax.
    ''' </summary>
    Private Sub ChPdfToImagesAll_CheckedChanged(sender As Object, e As EventArgs) Handles ChPdfToImagesAll.CheckedChanged
        CmbSplitPdf.SelectedIndex = 0
        ' The split-mode list is unlocked only for image conversion. Other operations keep their
        ' own list state.
        CmbSplitPdf.Enabled = (Not ChPdfToImagesAll.Checked And CmbPageHandle.SelectedIndex = 0)
        TPdfToImagesRange.Enabled = Not ChPdfToImagesAll.Checked
        If TPdfToImagesRange.Enabled Then
            ' This is a sample range showing single pages, a span, a negative (counted from the
            ' end) and 0. Elsewhere in this file 0 is written for the last page.
            TPdfToImagesRange.Text = "1,3-8,-3,0"
            TPdfToImagesRange.SelectAll()
            TPdfToImagesRange.Focus()
        Else
            ' "1-0" means first page through last page, the same as "all pages".
            TPdfToImagesRange.Text = "1-0"
        End If
        ChToLongImage.Checked = False
        ' A long image can be made only when converting to images with custom, odd or even pages,
        ' or with all pages. Split modes such as 5 to 7 cut pages apart and cannot be joined into
        ' one tall image.
        ChToLongImage.Enabled = (CmbPageHandle.SelectedIndex = 0 And (CmbSplitPdf.SelectedIndex = 0 Or CmbSplitPdf.SelectedIndex = 3 Or CmbSplitPdf.SelectedIndex = 4 Or ChPdfToImagesAll.Checked))
    End Sub

    Private Sub TPdfToImagesRange_TextChanged(sender As Object, e As EventArgs) Handles TPdfToImagesRange.TextChanged
    End Sub

    Private Sub CmdBPdf_MouseUp(sender As Object, e As MouseEventArgs) Handles CmdBPdf.MouseUp
        ' A right-click on the button clears list B, after a confirmation, and only if the list
        ' has items. DefaultButton2 makes Cancel the default, so pressing Enter does not clear the
        ' list.
        If e.Button = MouseButtons.Right And CmbBPdfList.Items.Count > 0 Then
            ResultCode = MsgBox("清空B列表？", MsgBoxStyle.OkCancel + MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "消息")
            If ResultCode = MsgBoxResult.Ok Then
                CmbBPdfList.Items.Clear()
                ' Tag keeps the file count and the caption shows it, so both go back to 0
                ' together.
                CmdBPdf.Tag = 0
                CmdBPdf.Text = "+...0"
            End If
        End If
    End Sub

    Private Sub ChDrawAllToOne_CheckedChanged(sender As Object, e As EventArgs) Handles ChDrawAllToOne.CheckedChanged
        ' Drawing all pages into one file needs a separate output. Save-as is therefore forced on
        ' and locked until the option is cleared.
        If ChDrawAllToOne.Checked Then
            ChSaveAs.Enabled = False
            ChSaveAs.Checked = True
        Else
            ChSaveAs.Enabled = True
        End If
    End Sub

    Private Sub ChKeepDir_CheckedChanged(sender As Object, e As EventArgs) Handles ChKeepDir.CheckedChanged
        ' Keeping the folder structure is refused, with a beep, when draw-all-to-one is on,
        ' CmbFunction is at index 3 and the operation is extraction (1). This combination produces
        ' a single output.
        If ChKeepDir.Checked And ChDrawAllToOne.Checked And CmbFunction.SelectedIndex = 3 And CmbPageHandle.SelectedIndex = 1 Then
            ChKeepDir.Checked = False
            Beep()
        End If
    End Sub

    Private Sub CmbDrawSpecial_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbDrawSpecial.SelectedIndexChanged
        ' The range box is editable only for special-draw mode 0. The other modes pick pages
        ' themselves.
        TPdfToImagesRange.Enabled = (CmbDrawSpecial.SelectedIndex = 0)
    End Sub

    Private Sub CmbSplitPdf_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbSplitPdf.SelectedIndexChanged
        NPdfSplitCol.Visible = (CmbSplitPdf.SelectedIndex = 7 And CmbPageHandle.SelectedIndex = 0)
        TPdfMemo.Text = Replace(TPdfMemo.Text, vbCrLf + "d1-仅奇数页；d2-仅偶数页", "")
        NPdfSplitCol.Visible = False
        ' The default minimum is 2, and each branch below lowers it to 1 where a count of 1 makes
        ' sense.
        NPdfSplitN.Minimum = 2
        ChKeepSplit.Checked = False
        ChKeepSplit.Enabled = False
        ChNonSplit.Checked = False
        ChNonSplit.Enabled = False
        ' Image conversion: 0 takes a custom range, 5 to 7 cut each page, and 1 to 4 fill in a
        ' fixed range.
        If CmbPageHandle.SelectedIndex = 0 Then
            NPdfSplitN.Minimum = 1
            Select Case CmbSplitPdf.SelectedIndex
                Case 0
                    TPdfToImagesRange.Enabled = True
                    ChPdfToImagesAll.Enabled = True
                    TPdfToImagesRange.Text = "1,3-8,-3,0"
                ' Modes 5 to 7 cut each page horizontally, vertically or into an n×m grid, with n
                ' from 1 to 32. The column count spinner is shown only for the grid (7). The memo
                ' gains a hint that d1 and d2 limit the work to odd or even pages.
                Case 5, 6, 7
                    NPdfSplitN.Enabled = True
                    NPdfSplitN.Minimum = 1
                    NPdfSplitN.Value = 1
                    NPdfSplitN.Maximum = 32
                    TPdfToImagesRange.Text = "1-0"
                    TPdfToImagesRange.Enabled = True
                    ChPdfToImagesAll.Enabled = False
                    NPdfSplitCol.Value = 1
                    NPdfSplitCol.Visible = (CmbSplitPdf.SelectedIndex = 7)
                    TPdfMemo.Text = TPdfMemo.Text + vbCrLf + "d1-仅奇数页；d2-仅偶数页"
                Case Else
                    NPdfSplitN.Enabled = False
                    TPdfToImagesRange.Enabled = False
                    ChPdfToImagesAll.Enabled = False
                    ' These fixed ranges show the syntax: 1 is the first page, 0 the last, +1 odd
                    ' pages and +2 even pages. Mode 2, for example, writes "0".
                    If CmbSplitPdf.SelectedIndex = 1 Then
                        TPdfToImagesRange.Text = "1"
                    ElseIf CmbSplitPdf.SelectedIndex = 2 Then
                        TPdfToImagesRange.Text = "0"
                    ElseIf CmbSplitPdf.SelectedIndex = 3 Then
                        TPdfToImagesRange.Text = "+1"
                    ElseIf CmbSplitPdf.SelectedIndex = 4 Then
                        TPdfToImagesRange.Text = "+2"
                    End If
            End Select
        ElseIf CmbPageHandle.SelectedIndex = 5 Then '页面替换
            ' The count is used only by "replace specified pages" (6), with at least 2.
            NPdfSplitN.Enabled = (CmbSplitPdf.SelectedIndex = 6)
            NPdfSplitN.Minimum = 2
            TPdfToImagesRange.Enabled = False
        ElseIf CmbPageHandle.SelectedIndex = 3 Then '页面分拆
            NPdfSplitN.Minimum = 1
            ' Split: 9 is the n×m grid and needs the column spinner, 7 and 8 are strip cuts, and 4
            ' and 5 need at least 2 (groups or documents). Only these enable the keep and no-split
            ' options.
            Select Case CmbSplitPdf.SelectedIndex
                Case 9
                    NPdfSplitCol.Visible = True
                    NPdfSplitN.Enabled = True
                    ChKeepSplit.Checked = False
                    ChKeepSplit.Enabled = True
                    ChNonSplit.Enabled = True
                Case 7, 8
                    NPdfSplitN.Enabled = True
                    ChKeepSplit.Checked = False
                    ChKeepSplit.Enabled = True
                    ChNonSplit.Enabled = True
                Case 4
                    NPdfSplitN.Minimum = 2
                    NPdfSplitN.Enabled = True
                Case 5
                    NPdfSplitN.Minimum = 2
                    NPdfSplitN.Enabled = True
                Case 6
            End Select
            TPdfToImagesRange.Enabled = (CmbSplitPdf.SelectedIndex = 0)
        Else
            NPdfSplitN.Minimum = 2
            NPdfSplitN.Maximum = 100
            NPdfSplitN.Value = 2
            ' Here the operation is 1, 2, 4 or beyond. The spinner is enabled for modes 4 or 5
            ' only above operation 2, so for extraction and deletion it stays off whatever mode is
            ' chosen.
            NPdfSplitN.Enabled = (CmbSplitPdf.SelectedIndex = 4 Or CmbSplitPdf.SelectedIndex = 5) And CmbPageHandle.SelectedIndex > 2
            TPdfToImagesRange.Enabled = (CmbSplitPdf.SelectedIndex = 0)
        End If
        If TPdfToImagesRange.Enabled Then
            TPdfToImagesRange.SelectAll()
            TPdfToImagesRange.Focus()
        End If
        ' Items marked "未开通" are not available. Resetting to index 0 runs this handler again,
        ' which sets up the custom-range state before the lines below run.
        If CmbSplitPdf.Text.Contains("未开通") Then
            MsgBox("功能未开通，敬请期待！", MsgBoxStyle.Critical, "消息")
            CmbSplitPdf.SelectedIndex = 0
        End If
        ChToLongImage.Checked = False
        ' This runs last so that it sees the final split mode, including a reset made just above.
        ChToLongImage.Enabled = (CmbPageHandle.SelectedIndex = 0 And (CmbSplitPdf.SelectedIndex = 0 Or CmbSplitPdf.SelectedIndex = 3 Or CmbSplitPdf.SelectedIndex = 4 Or ChPdfToImagesAll.Checked))
    End Sub

    Private Sub CmbPdfInsert_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbPdfInsert.SelectedIndexChanged
        ' Insert mode 0 is the only one that takes a typed page range. Focusing it lets the user
        ' type straight away.
        TPdfToImagesRange.Enabled = (CmbPdfInsert.SelectedIndex = 0)
        If TPdfToImagesRange.Enabled Then
            TPdfToImagesRange.SelectAll()
            TPdfToImagesRange.Focus()
        End If

        NPdfSplitN.Enabled = (CmbPdfInsert.SelectedIndex = 10 Or CmbPdfInsert.SelectedIndex = 11)
        ' Modes 10 and 11 take a count, and the spinner is set to 2 whichever mode is chosen.
        NPdfSplitN.Value = 2
        If CmbPdfInsert.Text.Contains("未开通") Then
            MsgBox("功能未开通，敬请期待！", MsgBoxStyle.Critical, "消息")
            CmbPdfInsert.SelectedIndex = 0
        End If
    End Sub

    Private Sub CmdCPdf_MouseUp(sender As Object, e As MouseEventArgs) Handles CmdCPdf.MouseUp
        ' Works like the B list's right-click clear, but for list C.
        If e.Button = MouseButtons.Right And CmbCPdfList.Items.Count > 0 Then
            ResultCode = MsgBox("清空C列表？", MsgBoxStyle.OkCancel + MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, "消息")
            If ResultCode = MsgBoxResult.Ok Then
                CmbCPdfList.Items.Clear()
                CmdCPdf.Tag = 0
                CmdCPdf.Text = "+...0"
            End If
        End If
    End Sub

    Private Sub CmbPageCopy_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbPageCopy.SelectedIndexChanged
        ' The guard skips the work while the page-copy list is disabled, such as when an item is
        ' set while another operation is active.
        If CmbPageCopy.Enabled Then
            ' Choosing an unavailable item warns and falls back to 0. The recursive call then sets
            ' the range box.
            If CmbPageCopy.Text.Contains("未开通") Then
                MsgBox("功能未开通，有需要请报告定制！", MsgBoxStyle.Critical, "消息")
                CmbPageCopy.SelectedIndex = 0
                Beep()
                Exit Sub
            End If
            ' Only copy mode 1 takes a typed list, and its sample "2+3+5+0" shows pages joined
            ' with "+". Other modes use the whole document, "1-0".
            TPdfToImagesRange.Enabled = (CmbPageCopy.SelectedIndex = 1)
            If TPdfToImagesRange.Enabled Then
                TPdfToImagesRange.Text = "2+3+5+0"
                TPdfToImagesRange.SelectAll()
                TPdfToImagesRange.Focus()
            Else
                TPdfToImagesRange.Text = "1-0"
            End If
        End If
    End Sub


    Private Sub CmbPrinters_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbPrinters.SelectedIndexChanged
        ' Index 0 is the placeholder taken from the Tag (see LRefreshPrinters_Click), so a count
        ' above 1 means at least one real printer is listed.
        CmdSetAsDefaultPriner.Enabled = CmbPrinters.Items.Count > 1
        CmdSetPrinterProperties.Enabled = CmbPrinters.Items.Count > 1
        NPrintCopies.Value = 1
        ChDualPage.Checked = False
        ChColorPrint.Checked = False
        ' Duplex and colour are looked up only for a real printer. Setting PrinterName on a new
        ' PrinterSettings makes CanDuplex and SupportsColor report on that printer. The
        ' placeholder keeps both boxes unchecked and as they were.
        If CmbPrinters.SelectedIndex > 0 Then
            Dim ThisPrinter As New System.Drawing.Printing.PrinterSettings
            ThisPrinter.PrinterName = CmbPrinters.Text
            ChDualPage.Checked = False
            ChDualPage.Enabled = ThisPrinter.CanDuplex
            ChColorPrint.Checked = False
            ChColorPrint.Enabled = ThisPrinter.SupportsColor
        End If
    End Sub

    Private Sub CmbPrintRange_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbPrintRange.SelectedIndexChanged
        TDualRange.Enabled = False
        ' Each preset writes its range text. "d2+" and "d1+" follow the memo's convention of
        ' even-only and odd-only pages, and "1-0" is first through last.
        Select Case CmbPrintRange.SelectedIndex
            Case 0
                TPrintPageRange.Text = "1-0"
            Case 1
                TPrintPageRange.Text = "d2+"
            Case 2
                TPrintPageRange.Text = "d1+"
            Case 3
                TPrintPageRange.Text = "p+"
            Case 4
                TPrintPageRange.Text = "t+"
            Case 5
                TPrintPageRange.Text = "1,3-5,0"
            Case 6
                TPrintPageRange.Text = "5"
            Case 7
                TPrintPageRange.Text = "1"
            Case 8
                TPrintPageRange.Text = "0"
            Case 9
                TPrintPageRange.Text = "-3"
            Case 10
                TPrintPageRange.Text = "1-0"
                ' Preset 10 prints every page and also opens TDualRange, with sample "2-5" as its
                ' own range.
                TDualRange.Text = "2-5"
                TDualRange.Enabled = True
            Case Else
                ' An unknown index beeps and resets to 0. This runs the handler again, and that
                ' call sets the range for preset 0.
                Beep()
                CmbPrintRange.SelectedIndex = 0
        End Select
        ' The text box is editable only for presets whose sample is meant to be changed (5, 6 and
        ' 9). The others keep their fixed codes.
        TPrintPageRange.Enabled = (CmbPrintRange.SelectedIndex = 5 Or CmbPrintRange.SelectedIndex = 6 Or CmbPrintRange.SelectedIndex = 9)
        If TPrintPageRange.Enabled Then
            TPrintPageRange.SelectAll()
            TPrintPageRange.Focus()
        End If
    End Sub

    Private Sub ChDualPage_CheckedChanged(sender As Object, e As EventArgs) Handles ChDualPage.CheckedChanged
        ' Binding a back page needs duplex printing, so it is cleared and locked whenever duplex
        ' changes. Clearing it runs ChBindBackPage_CheckedChanged, which disables the back-page
        ' controls.
        ChBindBackPage.Checked = False
        ChBindBackPage.Enabled = ChDualPage.Checked
    End Sub

    Private Sub ChBindBackPage_CheckedChanged(sender As Object, e As EventArgs) Handles ChBindBackPage.CheckedChanged
        LBackPage.Enabled = ChBindBackPage.Checked
        CmbPrintInsertPage.Enabled = ChBindBackPage.Checked
    End Sub

    Private Sub ChCustomCopies_CheckedChanged(sender As Object, e As EventArgs) Handles ChCustomCopies.CheckedChanged
        CmdSetCopies.Enabled = ChCustomCopies.Checked
        If ChCustomCopies.Checked Then
            ' Column 6 holds each row's copy count. Val gives 0 for blank or non-numeric cells, so
            ' those become 1, while counts already entered stay.
            PageGrid.Columns(6).Width = 40
            Dim ntTmp As Integer
            For i = 0 To PageGrid.Rows.Count - 1
                ntTmp = CInt(Val(PageGrid.Rows(i).Cells(6).Value))
                If ntTmp = 0 Then PageGrid.Rows(i).Cells(6).Value = 1
            Next
            PageGrid.Columns(6).Visible = True
        Else
            ' Hiding the column also resets every row to 1. Custom counts entered earlier
            ' therefore cannot take effect while the column is hidden.
            PageGrid.Columns(6).Width = PageGrid.Columns(6).MinimumWidth
            PageGrid.Columns(6).Visible = False
            For i = 0 To PageGrid.Rows.Count - 1
                PageGrid.Rows(i).Cells(6).Value = 1
            Next
        End If
    End Sub

    Private Sub CmdSetCopies_Click(sender As Object, e As EventArgs) Handles CmdSetCopies.Click
        ' With an empty grid there is nothing to set. The user is sent straight to adding files,
        ' through the add-files menu handler.
        If PageGrid.Rows.Count = 0 Then
            MsgBox("请先添加待打印的Pdf文件入列表！", MsgBoxStyle.Critical, "消息")
            MenuSubAddFiles_Click(sender, e)
            Exit Sub
        End If
        ' OkCancel plus AbortRetryIgnore adds up to YesNoCancel, so the box shows Yes, No and
        ' Cancel, and its result is compared with Yes and No. Cancel does nothing.
        ResultCode = MsgBox("请先选择列表中的一条记录或者勾选列表中的记录，然后设定自定义打印份数！" & vbCrLf + "是——对选中的单一记录设置自定义打印份数(下次请直接鼠标中键快速设置自定义打印份数)" + vbCrLf + "否——对勾选中的多条记录设置自定义打印份数", MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Information, "消息")
        If ResultCode = MsgBoxResult.Yes Then
            If PageGrid.CurrentRow IsNot Nothing Then PageGrid.CurrentRow.Cells(6).Value = NPrintCopies.Value
        ElseIf ResultCode = MsgBoxResult.No Then
            CmdSetCopies.Enabled = False
            ' Rows count as ticked when column 0 holds "√". The button is disabled while the loop
            ' runs, so it cannot be pressed again before the confirmation.
            For i = 0 To PageGrid.Rows.Count - 1
                If PageGrid.Rows(i).Cells(0).Value = "√" Then
                    PageGrid.Rows(i).Cells(6).Value = NPrintCopies.Value
                End If
            Next
            MsgBox("列表勾选中的自定义打印份数设置完毕！", MsgBoxStyle.Information, "消息")
            CmdSetCopies.Enabled = True
        End If
    End Sub

    Private Sub ChIncrementPrint_CheckedChanged(sender As Object, e As EventArgs) Handles ChIncrementPrint.CheckedChanged
        '打印编号、打印页码
        NPrintStartNo.Enabled = ChIncrementPrint.Checked
        NPrintStartNo.Value = 1
        NPrintEndNo.Value = 1
        NPrintEndNo.Enabled = ChIncrementPrint.Checked
        ' Numbered printing and replacement printing exclude each other. Unchecking the other box
        ' runs its handler, which recomputes the token and page-number state.
        If ChIncrementPrint.Checked Then ChReplacePrint.Checked = False
        NPrintNoBits.Enabled = ChIncrementPrint.Checked
        NPrintNoBits.Value = 0
        ' The token text and page-number spinner are shared by both modes, so they stay on while
        ' either mode is checked.
        TPrintToken.Enabled = ChIncrementPrint.Checked Or ChReplacePrint.Checked
        NPrintPageNo.Enabled = ChIncrementPrint.Checked Or ChReplacePrint.Checked
        NPrintPageNo.Value = 1
        ' Tag holds the default token text, which is restored on every toggle.
        TPrintToken.Text = TPrintToken.Tag
        If TPrintToken.Enabled Then
            TPrintToken.SelectAll()
            TPrintToken.Focus()
        End If
    End Sub

    Private Sub ChReplacePrint_CheckedChanged(sender As Object, e As EventArgs) Handles ChReplacePrint.CheckedChanged
        TPrintToken.Enabled = ChIncrementPrint.Checked Or ChReplacePrint.Checked
        NPrintPageNo.Enabled = ChIncrementPrint.Checked Or ChReplacePrint.Checked
        ' This is the mirror of ChIncrementPrint_CheckedChanged. Turning replacement on turns
        ' numbering off, and that handler runs and resets the numbering spinners.
        If ChReplacePrint.Checked Then ChIncrementPrint.Checked = False
        NPrintPageNo.Value = 1
        ' The replacement list is editable only in replacement mode, and it gets focus so the user
        ' can type at once.
        TReplacePrintList.Enabled = ChReplacePrint.Checked
        If ChReplacePrint.Checked Then
            TReplacePrintList.SelectAll()
            TReplacePrintList.Focus()
        End If
    End Sub

    Private Sub ChRecordSum_CheckedChanged(sender As Object, e As EventArgs) Handles ChRecordSum.CheckedChanged
        ' Both price fields go back to their defaults, 50 and 200, on every toggle, so values
        ' typed earlier are lost when the option is switched.
        NPrintPrice.Value = 50
        NPrintPrice.Enabled = ChRecordSum.Checked
        NPrintPriceColor.Value = 200
        NPrintPriceColor.Enabled = ChRecordSum.Checked
    End Sub

    Private Sub ChWhiteBlackPrint_CheckedChanged(sender As Object, e As EventArgs) Handles ChWhiteBlackPrint.CheckedChanged
        ' The separate colour printer can be chosen only when this mode is checked.
        CmbColorPrinter.Enabled = ChWhiteBlackPrint.Checked
    End Sub

    Private Sub OptPrintPdf_CheckedChanged(sender As Object, e As EventArgs) Handles OptPrintPdf.CheckedChanged
        ' A radio button raises CheckedChanged both when it is checked and when it is unchecked,
        ' so switching between PDF and Word clears the grid. LFilesList shows its Tag prefix with
        ' a count of 0.
        PageGrid.Rows.Clear()
        CmdWaterPre.Tag = ""
        ChWordToPdf.Checked = False
        ChWordToPdf.Enabled = False
        LFilesList.Text = LFilesList.Tag & 0
    End Sub

    Private Sub OptWord_CheckedChanged(sender As Object, e As EventArgs) Handles OptWord.CheckedChanged
        ChWordToPdf.Checked = False
        ' Converting Word to PDF is offered only when Word input is selected. The PDF handler
        ' disables it again.
        ChWordToPdf.Enabled = True
        PageGrid.Rows.Clear()
        CmdWaterPre.Tag = ""
        LFilesList.Text = LFilesList.Tag & 0
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox1.SelectedIndexChanged
    End Sub

    Private Sub CmbAPdfList_MouseUp(sender As Object, e As MouseEventArgs) Handles CmbAPdfList.MouseUp
        ' A right-click on list A is passed to CmdAPdf_MouseUp, so it acts like a right-click on
        ' the A button.
        If e.Button = MouseButtons.Right Then CmdAPdf_MouseUp(sender, e)
    End Sub

    Private Sub ChNonSplit_CheckedChanged(sender As Object, e As EventArgs) Handles ChNonSplit.CheckedChanged
        If ChNonSplit.Checked Then
            ' Non-uniform splitting is not available, so checking the box always shows the notice
            ' and unchecks it again.
            MsgBox("未功能未先打开Pdf文件页面进行预览，并且允许人工手动指定每一条分割线的坐标！此功能未开通，如确实需要，请报告定制！", MsgBoxStyle.Critical, "消息")
            ChNonSplit.Checked = False
        End If
    End Sub

    Private Sub ChAutoTrim_CheckedChanged(sender As Object, e As EventArgs) Handles ChAutoTrim.CheckedChanged
        ' Trim-and-merge depends on auto-trim, and it is reset to unchecked each time auto-trim
        ' changes.
        ChTrimAndMerger.Enabled = ChAutoTrim.Checked
        ChTrimAndMerger.Checked = False
    End Sub

    Private Sub ChTrimAndMerger_CheckedChanged(sender As Object, e As EventArgs) Handles ChTrimAndMerger.CheckedChanged
        ChDelPdfPage.Checked = False
        ' Page deletion follows whether trim-and-merge is enabled, not whether it is checked.
        ChDelPdfPage.Enabled = ChTrimAndMerger.Enabled
    End Sub

    Private Sub LRefreshPrinters_Click(sender As Object, e As EventArgs) Handles LRefreshPrinters.Click
        CmbPrinters.Items.Clear()
        ' Each list is rebuilt with its Tag text at index 0 as a placeholder. Other handlers rely
        ' on index 0 not being a real printer.
        CmbPrinters.Items.Add(CmbPrinters.Tag)
        CmbColorPrinter.Items.Clear()
        CmbColorPrinter.Items.Add(CmbColorPrinter.Tag)
        If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count = 0 Then
            ' The message appears only when the form is visible, so a refresh before the form is
            ' shown stays silent.
            If Me.Visible Then MsgBox("本机未安装得有打印机！", MsgBoxStyle.Critical, "消息")
        Else
            For Each printerName As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                ' Printers whose names contain "xps", "imaging" or "fax", in any case, are left
                ' out. Only the others are added.
                If printerName.ToLower.Contains("xps") Then
                ElseIf printerName.ToLower.Contains("imaging") Then
                ElseIf printerName.ToLower.Contains("fax") Then
                Else
                    Dim tmpPrinterSettings As New System.Drawing.Printing.PrinterSettings
                    CmbPrinters.Items.Add(printerName)
                    tmpPrinterSettings.PrinterName = printerName
                    ' The colour-printer list gets only printers whose settings report
                    ' SupportsColor.
                    If tmpPrinterSettings.SupportsColor Then CmbColorPrinter.Items.Add(printerName)
                End If
            Next
            Application.DoEvents()
        End If


        ' Selecting index 0 runs CmbPrinters_SelectedIndexChanged, which resets copies, duplex and
        ' colour to match the rebuilt list.
        CmbPrinters.SelectedIndex = 0
        CmbColorPrinter.SelectedIndex = 0
    End Sub

End Class
