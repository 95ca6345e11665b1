' Windows Forms handlers for a PDF batch tool's options, a printer-progress poller and a search
' routine that finds, deletes, replaces or highlights text in every PDF listed in PageGrid using
' Aspose.Pdf. The option handlers enable, reset and cross-uncheck the controls that
' CmdPdfLook_Click later reads, so what each checkbox and combo index means is settled there. Each
' grid row describes one file: cell 1 is its name, cell 2 its extension, cell 3 its folder, cell 4
' its page count and cell 8 its status or report text. Long loops call Application.DoEvents and
' check GetPrintingInfos.Abort so the user can stop them.
Imports System.Drawing.Imaging
Imports System.IO
Imports System.ComponentModel
Imports System.Threading
Imports System.Runtime.InteropServices
Imports ThoughtWorks

Imports Aspose.Words
Imports Aspose.Words.Lists
Imports Aspose.Words.Rendering
Imports Aspose.Words.Drawing
Imports Aspose.Words.Properties

Imports Aspose.Pdf
Imports Aspose.Pdf.Text
Imports Aspose.Pdf.Annotations

Imports Aspose.Imaging
Imports Aspose.Imaging.ImageOptions
Imports Aspose.Imaging.FileFormats.Cad
Imports Aspose.Imaging.FileFormats.Emf
Imports Aspose.Imaging.FileFormats.Tiff
Imports Aspose.Imaging.Shapes


Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Collections.Concurrent
Imports System.Printing
Imports System.Reflection.Emit


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub ChSizeNotSame_CheckedChanged(sender As Object, e As EventArgs) Handles ChSizeNotSame.CheckedChanged
        ' Asking before enabling the mode; on Cancel, unchecking re-enters this handler, which
        ' then disables the size box.
        If ChSizeNotSame.Checked Then
            ResultCode = MsgBox("启用本模式，则处理速度将变慢，只有确认每页Pdf的尺寸并非一致时才应启用！", vbOKCancel + vbExclamation, "消息")
            If ResultCode = vbCancel Then
                ChSizeNotSame.Checked = False
            End If
        End If
        With TVideoSize
            .Enabled = ChSizeNotSame.Checked
            If .Enabled Then
                ' A default size is preselected so typing replaces it at once.
                .Text = "880x1288"
                .SelectAll()
                .Focus()
            End If
        End With
    End Sub

    Private Sub ChLogo_CheckedChanged(sender As Object, e As EventArgs) Handles ChLogo.CheckedChanged
        ' The position resets to the first entry on every toggle.
        CmbLogoPosition.SelectedIndex = 0
        CmbLogoPosition.Enabled = ChLogo.Checked
        ' Dir returns an empty string when the file does not exist, so checking the box with no
        ' usable logo opens the logo picker through its double-click handler.
        If ChLogo.Checked And Dir(LLogoFile.Text) = "" Then
            LLogoFile_DoubleClick(sender, e)
        End If
    End Sub

    Private Sub ChTextLogo_CheckedChanged(sender As Object, e As EventArgs) Handles ChTextLogo.CheckedChanged
        ' Each toggle resets position to index 2 and size to 30 before enabling or disabling the
        ' controls.
        CmbTextPosition.SelectedIndex = 2
        CmbTextPosition.Enabled = ChTextLogo.Checked
        TTextLogo.Enabled = ChTextLogo.Checked
        NTextSize.Value = 30
        NTextSize.Enabled = ChTextLogo.Checked
        If TTextLogo.Enabled Then
            TTextLogo.SelectAll()
            TTextLogo.Focus()
        End If
        LSize.Visible = ChTextLogo.Checked

    End Sub


    Private Sub LLogoFile_Click(sender As Object, e As EventArgs) Handles LLogoFile.Click
    End Sub

    ''' <summary>
    ''' Polls the printer over WMI until the printed page count reaches the document's pages times
    ''' Copies, writing progress to status cell 8 of grid row Fi. Returns True at once if the page
    ''' count cannot be read or is zero. For example, 5 pages with 2 copies waits for a count of 10.
    ''' The pages last seen are added to HasPrinted, and the result tells whether the target was
    ''' reached rather than aborted.
    ''' </summary>
    Private Function GetPrintJobStatus(ByRef PdfDoc As Aspose.Pdf.Document, Fi As Long, printerName As String, Copies As Integer, ByRef HasPrinted As Integer) As Boolean
        '获取指定打印机当前的所有打印作业的状态，并返回文档Fi索引上的状态

        On Error Resume Next

        Dim Pages As Long = PdfDoc.Pages.Count * Copies

        If Err.Number <> 0 Or Pages = 0 Then Return True

        Dim HasPrintPages As Long
        Dim JobName As String = System.IO.Path.GetFileName(PdfDoc.FileName)
        ' The loop polls the printer once a second until every page is counted or Abort is set.
        ' DoEvents lets the UI set that flag.
        Do
            Dim _PrinterStatus As Integer = -1
            ' The WMI path selects the Win32_Printer instance whose DeviceId is the printer name.
            Dim strPrinterAccess As String = "win32_printer.DeviceId='" & printerName & "'"
            Dim indPrinter As New Management.ManagementObject(strPrinterAccess)
            indPrinter.Get()
            _PrinterStatus = Convert.ToInt32(indPrinter.Properties("PrinterStatus").Value)
            Dim _PrinterStatusContent As String = GetPrinterStatus(printerName, _PrinterStatus)
            If _PrinterStatusContent = "正在打印" Or _PrinterStatusContent = "未知" Or 1 = 1 Then
                Dim job1 As System.Management.PropertyData
                ' Each printer property is written to the console, and the value of the one named
                ' "页数" is taken as the pages printed so far.
                For Each job1 In indPrinter.Properties
                    Console.WriteLine($"{job1.Name}: {job1.Value}")
                    If job1.Name = "页数" Then
                        HasPrintPages = job1.Value
                        Exit For
                    End If
                Next
                PageGrid.Rows(Fi).Cells(8).Value = "打印中..." & HasPrintPages & "/" & Pages

            End If
            If HasPrintPages >= Pages Then Exit Do
            System.Threading.Thread.Sleep(1000)
            Application.DoEvents()
            If GetPrintingInfos.Abort Then
                Exit Do
            End If
        Loop

        PageGrid.Rows(Fi).Cells(8).Value = "Ok！" & HasPrintPages & "/" & Pages
        ' HasPrinted accumulates across calls, so the caller can total pages over several
        ' documents.
        HasPrinted += HasPrintPages
        Return HasPrintPages >= Pages
    End Function



    Private Sub TTextLogo_TextChanged(sender As Object, e As EventArgs) Handles TTextLogo.TextChanged

    End Sub

    ''' <summary>
    ''' The default button is No, so pressing Enter does not pause.
    ''' </summary>
    Private Sub MenuPause_Click(sender As Object, e As EventArgs) Handles MenuPause.Click
        ResultCode = MsgBox("暂停操作？", vbYesNo + vbExclamation + vbDefaultButton2, "消息")
        Dim PrinterInfo As Byte
        If ResultCode = vbYes Then
            On Error Resume Next
            ' Stops the Windows print spooler service through a hidden console, then sends a pause
            ' control to the printer handle held in GetPrintingInfos.
            Dim Pid As Integer = Shell("cmd.exe /c net stop spooler", vbHide)
            Dim Rt As Integer = SetPrinter(GetPrintingInfos.ThisPrinterHanlde, 0, PrinterInfo, GetPrintingInfos.PRINTER_CONTROL_PAUSE)
            ' The menus and OpPause/OpResume flags change only when SetPrinter reports success
            ' with a nonzero result.
            If Rt <> 0 Then
                OpPause = True
                OpResume = False
                MenuResume.Visible = True
                MenuPause.Visible = False
            End If
        End If

    End Sub


    Private Sub CmbCPdfList_MouseUp(sender As Object, e As MouseEventArgs) Handles CmbCPdfList.MouseUp, CmbDPdfList.MouseUp
        ' A right-click on either list is handled like a right-click on that list's button.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If sender Is CmbDPdfList Then CmdDPdf_MouseUp(sender, e) Else CmdCPdf_MouseUp(sender, e)
        End If
    End Sub

    Private Sub NTextSize_ValueChanged(sender As Object, e As EventArgs) Handles NTextSize.ValueChanged
        ' The preview label uses pixel units so its height matches the chosen size number
        ' directly.
        LSize.Font = New System.Drawing.Font("微软雅黑", NTextSize.Value, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
    End Sub

    ''' <summary>
    ''' Strips characters unusable in a file name (quote, pipe, slashes, angle brackets, ?, *, !,
    ''' colon) from the merged-file name; if nothing is left it falls back to a default name and
    ''' beeps.
    ''' </summary>
    Private Sub TMergePdfName_Validating(sender As Object, e As CancelEventArgs) Handles TMergePdfName.Validating
        Dim S As String = TMergePdfName.Text.Trim
        S = Replace(S, Chr(34), "")
        S = Replace(S, Chr(124), "")

        S = Replace(S, Chr(92), "") '\
        S = Replace(S, Chr(47), "") '/
        S = Replace(S, Chr(60), "") '<
        S = Replace(S, Chr(62), "") '>

        S = Replace(S, Chr(63), "") '?
        S = Replace(S, Chr(42), "") '*
        S = Replace(S, Chr(33), "") '!
        S = Replace(S, Chr(58), "") ':

        If S = "" Then
            S = "我的合并"
            Beep()
        End If
        TMergePdfName.Text = S
    End Sub

    Private Sub TPdfSearchKey_TextChanged(sender As Object, e As EventArgs) Handles TPdfSearchKey.TextChanged

    End Sub

    ''' <summary>
    ''' Folder paths keep slashes and colons, so only the other reserved characters are removed; an
    ''' empty entry or a folder that does not exist reverts to the value stored in Tag.
    ''' </summary>
    Private Sub TInputDir_Validating(sender As Object, e As CancelEventArgs) Handles TInputDir.Validating
        TInputDir.Text = TInputDir.Text.Trim
        Dim S As String = TInputDir.Text

        S = Replace(S, Chr(34), "")
        S = Replace(S, Chr(124), "")

        S = Replace(S, Chr(60), "") '<
        S = Replace(S, Chr(62), "") '>

        S = Replace(S, Chr(63), "") '?
        S = Replace(S, Chr(42), "") '*
        S = Replace(S, Chr(33), "") '!

        TInputDir.Text = S

        If TInputDir.Text = "" Then
            TInputDir.Text = TInputDir.Tag
        Else
            ' The Tag value itself is accepted without the existence check.
            If TInputDir.Text <> TInputDir.Tag And Dir(TInputDir.Text, vbDirectory) = "" Then
                TInputDir.Text = TInputDir.Tag
            End If
        End If
    End Sub

    Private Sub ChPdfSearchAndDel_CheckedChanged(sender As Object, e As EventArgs) Handles ChPdfSearchAndDel.CheckedChanged
        ' Delete and replace exclude each other; highlighting is always cleared here and is
        ' allowed only when delete is off.
        If ChPdfSearchAndDel.Checked Then
            ChPdfSearchAndReplace.Checked = False
        End If

        ChPdfSearchAndHighLight.Checked = False
        ChPdfSearchAndHighLight.Enabled = Not ChPdfSearchAndDel.Checked

    End Sub

    Private Sub ChPdfSearchAndReplace_CheckedChanged(sender As Object, e As EventArgs) Handles ChPdfSearchAndReplace.CheckedChanged
        If ChPdfSearchAndReplace.Checked Then
            ChPdfSearchAndDel.Checked = False
        End If

        ' The replacement source resets to index 0, which replaces matches with the file name.
        CmbPdfSearchAndReplaceText.Enabled = ChPdfSearchAndReplace.Checked
        CmbPdfSearchAndReplaceText.SelectedIndex = 0
        If CmbPdfSearchAndReplaceText.Enabled Then
            CmbPdfSearchAndReplaceText.SelectAll()
            CmbPdfSearchAndReplaceText.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Runs over every grid row: opens the PDF, optionally renames it by title or strips headers,
    ''' footers, watermarks, stamps and links, then searches the chosen pages for TPdfSearchKey and
    ''' edits each hit. Per-page hits accumulate in Rt1, shown live in TPdfSearchReport and stored
    ''' in cell 8.
    ''' </summary>
    Private Sub CmdPdfLook_Click(sender As Object, e As EventArgs) Handles CmdPdfLook.Click

        If PageGrid.Rows.Count = 0 Then
            MsgBox("请先添加待搜索查找的Pdf文档入列表！", vbCritical, "消息")
            Exit Sub
        End If

        ' VIPLogin updates IsValidated by reference; when still unvalidated, the loop stops after
        ' row index 3 (four files) and each file is searched only through half its pages.
        If Not IsValidated Then VIPLogin(IsValidated, "请尚未登录VIP会员，将不能完全搜索整份Pdf文档所有页面和处理所有列表中的文件！")
        SetControlsState(True)

        Dim TrueBookMarkPage As Integer = 0

        For K As Integer = 0 To PageGrid.Rows.Count - 1
            TrueBookMarkPage = 0
            ' Progress is the share of rows started, for example row index 0 of 4 rows gives 25.
            PrintProgressBar.Value = (K + 1) / PageGrid.Rows.Count * 100

            ' On Error Resume Next stays in force for the rest of the procedure; at K = 0 the row
            ' index -1 fails and that error is passed over.
            On Error Resume Next
            PageGrid.Rows(K - 1).Selected = False
            PageGrid.Rows(K).Selected = True
            PageGrid.FirstDisplayedScrollingRowIndex = K

            Application.DoEvents()

            If GetPrintingInfos.Abort Then
                Exit For
            End If

            ' The full path is folder (cell 3), then a slash, the name (cell 1), a dot and the
            ' extension (cell 2).
            Dim TPdfFileName As String = PageGrid.Rows(K).Cells(3).Value & "/" & PageGrid.Rows(K).Cells(1).Value & "." & PageGrid.Rows(K).Cells(2).Value
            ' Clearing first makes the following check reflect only the document load; a failed
            ' load writes the error text to the status cell and skips the file.
            Err.Clear()
            Dim PdfDoc As New Aspose.Pdf.Document(TPdfFileName)
            If Err.Number <> 0 Then
                PageGrid.Rows(K).Cells(8).Value = Err.Description
                If Not IsValidated And K >= 3 Or GetPrintingInfos.Abort Then Exit For
                Continue For
            End If

            Dim TotalPages As Integer = PdfDoc.Pages.Count
            PageGrid.Rows(K).Cells(4).Value = TotalPages


            Dim Rt1 As String = ""
            Dim RCount As Integer = 0
            ' The content editor exists only when stamp deletion is ticked in mode 1, which is the
            ' same condition under which it is used per page.
            Dim Pd As Aspose.Pdf.Facades.PdfContentEditor

            '先处理章节书签相关数据
            If CmbPdfDataMode.SelectedIndex = 1 Then
                If ChPdfDelStampAnno.Checked Then
                    Pd = New Aspose.Pdf.Facades.PdfContentEditor
                    Pd.BindPdf(PdfDoc)
                End If
                If ChPdfDelBookmark.Checked Then
                    PdfDoc.Outlines.Delete()
                End If
            End If

            ' Rename-by-title reads only page 1 and disposes the document, so this file gets no
            ' search or edit. The first line of page 1 becomes the file's name.
            If ChPdfRanameByTitle.Checked Then
                '获取标题样式重命名Pdf
                Dim tfa As Aspose.Pdf.Text.ParagraphAbsorber = New Aspose.Pdf.Text.ParagraphAbsorber()
                tfa.Visit(PdfDoc.Pages(1))
                Dim Title As String = ""
                ' The title is the first line of the first paragraph in the first section of page
                ' 1, its text fragments joined with spaces.
                Title = String.Join(" ", tfa.PageMarkups(0).Sections(0).Paragraphs(0).Lines(0).Select(Function(t) t.Text)).Trim
                PdfDoc.Dispose()
                PdfDoc = Nothing
                If Title <> "" Then
                    ' The rename keeps the folder and extension, and cell 1 is updated so the row
                    ' points to the new name.
                    Rename(TPdfFileName, PageGrid.Rows(K).Cells(3).Value & "/" & Title & "." & PageGrid.Rows(K).Cells(2).Value)
                    PageGrid.Rows(K).Cells(1).Value = Title
                End If
            Else
                For J As Integer = 1 To TotalPages
                    ' RCount counts hits on the current page only.
                    RCount = 0
                    PageGrid.Rows(K).Cells(8).Value = J & "/" & TotalPages

                    ' Unvalidated example: with 10 pages the loop stops at J = 6, so pages 1 to 5
                    ' are searched; with 9 pages it stops at J = 5.
                    If Not IsValidated And J > TotalPages / 2 Or GetPrintingInfos.Abort Then Exit For

                    If Not ChPdfSearchAllPage.Checked Then
                        Select Case CmbPdfPageRange.SelectedIndex
                            Case 1
                                ' Index 1 jumps straight to the last page, so only that page is
                                ' processed.
                                J = TotalPages
                            Case 3
                                ' Index 3 keeps odd pages and index 4 keeps even pages.
                                If J Mod 2 = 0 Then Continue For
                            Case 4
                                If J Mod 2 = 1 Then Continue For
                            Case 5
                                ' Index 5 is the first N pages: N = 3 processes pages 1 to 3 and
                                ' exits at page 4; N = 0 processes every page.
                                If J <= NPdfLookPage.Value Or NPdfLookPage.Value = 0 Then
                                Else
                                    If J >= NPdfLookPage.Value And NPdfLookPage.Value > 0 Then Exit For
                                    Continue For
                                End If
                            Case 6
                                ' Index 6 is the last N pages: with 10 pages and N = 3 it
                                ' processes pages 8 to 10; N of 0 or at least the page count
                                ' processes every page.
                                If NPdfLookPage.Value = 0 Or NPdfLookPage.Value >= TotalPages Then
                                Else
                                    If J >= TotalPages - NPdfLookPage.Value + 1 Then
                                    Else
                                        Continue For
                                    End If
                                End If
                            Case 7
                                ' Index 7 matches index 6, except that N of 0 or at least the page
                                ' count jumps to the last page only.
                                If NPdfLookPage.Value = 0 Or NPdfLookPage.Value >= TotalPages Then
                                    J = TotalPages
                                Else
                                    If J >= TotalPages - NPdfLookPage.Value + 1 Then
                                    Else
                                        Continue For
                                    End If
                                End If
                            Case 8, 9
                                Dim First, Last As Integer
                                First = NPdfLookPage.Value
                                Last = NPdfLookPage2.Value
                                ' A bound of 0 or past the end becomes the last page; index 8
                                ' counts both bounds from the end, so with 10 pages, 2 and 4
                                ' become 9 and 7, then swap to the range 7 to 9.
                                If First = 0 Or First > TotalPages Then First = TotalPages
                                If Last = 0 Or Last > TotalPages Then Last = TotalPages
                                If CmbPdfPageRange.SelectedIndex = 8 Then
                                    First = TotalPages - First + 1
                                    Last = TotalPages - Last + 1
                                End If
                                If First > Last Then
                                    Dim Rt As Integer = First
                                    First = Last
                                    Last = Rt
                                End If
                                If J >= First And J <= Last Then
                                Else
                                    Continue For
                                End If
                        End Select
                    End If

                    If CmbPdfDataMode.SelectedIndex = 1 Then
                        If ChPdfDelHeader.Checked Or ChPdfDelFooter.Checked Then
                            '如果删除页眉页脚
                            Dim mymb As Aspose.Pdf.Rectangle = PdfDoc.Pages(J).MediaBox
                            ' The crop box is cloned so edits do not change the page's box until
                            ' it is assigned back; it is widened to the full page width first.
                            Dim mycb As Aspose.Pdf.Rectangle = PdfDoc.Pages(J).CropBox.Clone

                            mycb.URX = PdfDoc.Pages(J).PageInfo.Width
                            mycb.LLX = 0
                            If ChPdfDelFooter.Checked Then
                                ' The footer cut raises the bottom edge by 70 units, the header
                                ' cut lowers the top edge by 70; with both ticked the second
                                ' assignment carries both cuts.
                                mycb.LLY = 70 '设置裁剪边距
                                PdfDoc.Pages(J).CropBox = mycb
                            End If
                            If ChPdfDelHeader.Checked Then
                                mycb.URY = PdfDoc.Pages(J).PageInfo.Height - 70 '设置裁剪边距
                                PdfDoc.Pages(J).CropBox = mycb
                            End If
                            ' The media box is restored and the page size reset to it after
                            ' cropping.
                            PdfDoc.Pages(J).MediaBox = mymb
                            PdfDoc.Pages(J).SetPageSize(mymb.Width, mymb.Height)

                            If ChPdfKeepPageNo.Checked And ChPdfDelFooter.Checked Then
                                ' A graph 80 units tall, as wide as page 1, holds a small
                                ' rectangle centred horizontally at height 40 that carries the
                                ' page number J, replacing the cropped footer number.
                                Dim Gh As New Aspose.Pdf.Drawing.Graph(PdfDoc.Pages(1).PageInfo.Width, 80)
                                PdfDoc.Pages(J).Paragraphs.Add(Gh)

                                Dim rc = New Aspose.Pdf.Drawing.Rectangle(PdfDoc.Pages(1).PageInfo.Width / 2 - 3, 40, PdfDoc.Pages(1).PageInfo.Width / 2 + 3, 40)
                                Dim cx As Aspose.Imaging.Color = Aspose.Imaging.ColorTranslator.FromHtml("#000000")
                                rc.Text = New Aspose.Pdf.Text.TextFragment(J)
                                rc.GraphInfo.Color = Aspose.Pdf.Color.Black
                                Gh.Shapes.Add(rc)
                            End If

                        End If
                        If ChPdfDelStampTextWater.Checked Then
                            '删除文字水印
                            Dim alist As Aspose.Pdf.Annotations.AnnotationCollection = PdfDoc.Pages(J).Annotations
                            ' Watermark annotations are removed from the highest index down so
                            ' deletions do not shift entries not yet visited; the collection is
                            ' 1-based.
                            For ai As Integer = alist.Count To 1 Step -1
                                Dim myAnno As Aspose.Pdf.Annotations.Annotation = alist(ai)
                                If myAnno.AnnotationType = Aspose.Pdf.Annotations.AnnotationType.Watermark Then
                                    PdfDoc.Pages(J).Annotations.Delete(myAnno)
                                End If
                            Next
                        End If
                        If ChPdfDelStampAnno.Checked Then
                            '删除印章
                            Dim StampBs() As Aspose.Pdf.Facades.StampInfo
                            ' Every stamp on page J is deleted by its id through the editor bound
                            ' to the document.
                            StampBs = Pd.GetStamps(J)
                            For Each stp As Aspose.Pdf.Facades.StampInfo In StampBs
                                Pd.DeleteStampById(stp.StampId)
                            Next
                        End If

                        If ChPdfDelUrl.Checked Or ChPdfDelHyper.Checked Then
                            Dim Ls As Integer
                            Ls = PdfDoc.Pages(J).Annotations.Count

                            ' Each annotation is read as a link and any URI action has its address
                            ' cleared; afterwards every annotation on the page is flattened into
                            ' page content.
                            For i As Integer = 1 To Ls
                                Dim annotation As LinkAnnotation = PdfDoc.Pages(J).Annotations(i)
                                If TypeOf annotation.Action Is Aspose.Pdf.Annotations.GoToURIAction Then
                                    Dim goToAction As GoToURIAction = annotation.Action
                                    goToAction.URI = ""
                                End If
                            Next
                            Dim alist As Aspose.Pdf.Annotations.AnnotationCollection = PdfDoc.Pages(J).Annotations
                            For Each aitem As Aspose.Pdf.Annotations.Annotation In alist
                                aitem.Flatten()
                            Next
                        End If
                    End If

                    '获取关键字所在位置（ 矩形对象）
                    Dim tfa As TextFragmentAbsorber = New TextFragmentAbsorber(TPdfSearchKey.Text, New TextSearchOptions(ChPdfSearchRex.Checked))
                    PdfDoc.Pages(J).Accept(tfa)
                    Dim TF As TextFragmentCollection = tfa.TextFragments
                    If TF.Count > 0 Then
                        Rt1 &= "第" & J & "页" & vbCrLf
                        TPdfSearchReport.Text = Rt1
                        For Each tf1 As TextFragment In TF
                            RCount += 1
                            ' Mode 1 always deletes matched text by setting it empty, whatever the
                            ' checkboxes say.
                            If ChPdfSearchAndDel.Checked Or CmbPdfDataMode.SelectedIndex = 1 Then
                                tf1.Text = ""
                            ElseIf ChPdfSearchAndReplace.Checked Or ChPdfSearchAndHighLight.Checked Or CmbPdfDataMode.SelectedIndex = 2 Then
                                '搜索并替换所有，或指搜索并高亮
                                If ChPdfSearchAndReplace.Checked Or CmbPdfDataMode.SelectedIndex = 2 Then
                                    Select Case CmbPdfSearchAndReplaceText.SelectedIndex
                                        ' Replacement sources are: 0 the row's file name, 1
                                        ' today's date, 2 the current time, 3 both, 4 the file's
                                        ' last-modified date and time, and any other index the
                                        ' text typed in the combo; month 3 formats as 03.
                                        Case 0
                                            tf1.Text = PageGrid.Rows(K).Cells(1).Value

                                        Case 1
                                            tf1.Text = Now.Year & "-" & Format(Now.Month, "00") & "-" & Format(Now.Day, "00")
                                        Case 2
                                            tf1.Text = Format(Now.Hour, "00") & ":" & Format(Now.Minute, "00") & ":" & Format(Now.Second, "00")
                                        Case 3
                                            tf1.Text = Now.Year & "-" & Format(Now.Month, "00") & "-" & Format(Now.Day, "00") & " " & Format(Now.Hour, "00") & ":" & Format(Now.Minute, "00") & ":" & Format(Now.Second, "00")
                                        Case 4
                                            Dim TRQ As Date = FileDateTime(TPdfFileName)
                                            tf1.Text = TRQ.Year & "-" & Format(TRQ.Month, "00") & "-" & Format(TRQ.Day, "00") & " " & Format(TRQ.Hour, "00") & ":" & Format(TRQ.Minute, "00") & ":" & Format(TRQ.Second, "00")

                                        Case Else
                                            tf1.Text = CmbPdfSearchAndReplaceText.Text
                                    End Select
                                End If
                                ' Highlighting applies after any replacement, so replaced text can
                                ' also be highlighted.
                                If ChPdfSearchAndHighLight.Checked Then
                                    tf1.TextState.ForegroundColor = Aspose.Pdf.Color.FromRgb(System.Drawing.Color.Black)
                                    tf1.TextState.BackgroundColor = Aspose.Pdf.Color.FromRgb(System.Drawing.Color.Yellow)
                                End If
                            End If
                            ' Without all-pages mode only the first hit on each page is counted
                            ' and edited.
                            If Not ChPdfSearchAllPage.Checked Then Exit For
                        Next
                    End If
                    Rt1 &= "命中" & RCount & vbCrLf
                    TPdfSearchReport.Text = Rt1

                    ' When all-pages is unchecked and the range sets no page filter, the loop ends
                    ' after the first page.
                    If ChPdfSearchAllPage.Checked = False Then
                        If CmbPdfPageRange.SelectedIndex < 3 Then Exit For
                    Else
                        Application.DoEvents()
                        ' Reached only if the user unchecks all-pages while DoEvents runs; the
                        ' loop then ends for indexes 0 and 1, ends once page N is reached for
                        ' index 5, and otherwise continues.
                        If ChPdfSearchAllPage.Checked = False Then
                            Select Case CmbPdfPageRange.SelectedIndex
                                Case 0, 1
                                    Exit For
                                Case 5

                                    If J >= NPdfLookPage.Value And NPdfLookPage.Value > 0 Then Exit For

                                Case Else
                                    Continue For
                            End Select
                        End If

                    End If
                Next
                ' The file's report goes to its status cell, and an edited document is saved: as name.pdf in
                ' the output folder, or over the source when "save as" is off.
                PageGrid.Rows(K).Cells(8).Value = Rt1
                ' Saving depends on these checkboxes; modes 1 and 2 tick delete or replace through
                ' the mode handler, so their edits are saved too.
                If ChPdfSearchAndDel.Checked Or ChPdfSearchAndReplace.Checked Or ChPdfSearchAndHighLight.Checked Then
                    If ChSaveAs.Checked Then PdfDoc.Save(TOutputDir.Text & "/" & PageGrid.Rows(K).Cells(1).Value & ".pdf") Else PdfDoc.Save(TPdfFileName)
                End If
            End If

            ' The title branch already disposed the document and set it to Nothing, so only the
            ' other branch is disposed here.
            If PdfDoc IsNot Nothing Then PdfDoc.Dispose()
            Application.DoEvents()
            If Not IsValidated And K >= 3 Or GetPrintingInfos.Abort Then Exit For

        Next

        MsgBox("Pdf文档搜索处理完毕！稍后可以单击列表文件的【状态栏】查看详细结果报告！", vbInformation, "消息")
        SetControlsState(False)
    End Sub

    ''' <summary>
    ''' Mode 1 enables the removal group, forces delete on and locks the edit checkboxes; mode 2
    ''' forces replace on; other modes unlock all three and clear them.
    ''' </summary>
    Private Sub CmbPdfDataMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbPdfDataMode.SelectedIndexChanged
        GrpDel.Enabled = CmbPdfDataMode.SelectedIndex = 1
        ChPdfDelHeader.Checked = True

        ChPdfSearchAndDel.Checked = False
        ChPdfSearchAndDel.Enabled = True
        ChPdfSearchAndReplace.Checked = False
        ChPdfSearchAndReplace.Enabled = True
        ChPdfSearchAndHighLight.Checked = False
        ChPdfSearchAndHighLight.Enabled = True
        If CmbPdfDataMode.SelectedIndex = 1 Then
            ChPdfSearchAndDel.Enabled = False
            ChPdfSearchAndDel.Checked = True
            ChPdfSearchAndReplace.Enabled = False
            ChPdfSearchAndHighLight.Enabled = False
        ElseIf CmbPdfDataMode.SelectedIndex = 2 Then
            ChPdfSearchAndReplace.Enabled = False
            ChPdfSearchAndReplace.Checked = True
            ChPdfSearchAndDel.Enabled = False
        End If

        ' An entry whose text marks it as not activated falls back to index 0 with a beep.
        If CmbPdfDataMode.Text.Contains("未开通") Then
            CmbPdfDataMode.SelectedIndex = 0
            Beep()
        End If

    End Sub

    Private Sub ChPdfSearchAllPage_CheckedChanged(sender As Object, e As EventArgs) Handles ChPdfSearchAllPage.CheckedChanged

        ' The range resets to index 0 and is editable only when all-pages is off.
        CmbPdfPageRange.SelectedIndex = 0
        CmbPdfPageRange.Enabled = Not (ChPdfSearchAllPage.Checked)

    End Sub

    Private Sub CmbPdfPageRange_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbPdfPageRange.SelectedIndexChanged
        ' The first number box serves the count-based ranges from index 5, the second only the
        ' two-bound ranges at 8 and 9.
        NPdfLookPage.Enabled = CmbPdfPageRange.SelectedIndex >= 5
        NPdfLookPage2.Enabled = CmbPdfPageRange.SelectedIndex >= 8
    End Sub

    Private Sub ChMergeNAsOne_CheckedChanged(sender As Object, e As EventArgs) Handles ChMergeNAsOne.CheckedChanged
        ' The group size resets to 2, and merging by groups excludes merging from pictures.
        NMerge.Value = 2
        NMerge.Enabled = ChMergeNAsOne.Checked
        If ChMergeNAsOne.Checked Then
            ChPdfMergeFromPics.Checked = False
        End If

    End Sub

    Private Sub DG_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles PageGrid.CellContentClick
        ' With function 6 selected, clicking a status cell shows that file's stored search report.
        If CmbFunction.SelectedIndex = 6 And e.ColumnIndex = 8 Then
            TPdfSearchReport.Text = PageGrid.CurrentCell.Value
        End If
    End Sub

    Private Sub ChRotateAnyAngle_CheckedChanged(sender As Object, e As EventArgs) Handles ChRotateAnyAngle.CheckedChanged
        ' The preview is hidden because the rotation it showed no longer applies.
        PicPre.Visible = False
        LHidePre.Visible = False
        NPdfPageRotate.Enabled = ChRotateAnyAngle.Checked
        If ChRotateAnyAngle.Checked Then
            ' The angle defaults to -3 when enabled and returns to 0 when disabled.
            NPdfPageRotate.Value = -3
        Else
            NPdfPageRotate.Value = 0
        End If
        If ChRotateAnyAngle.Checked Then
            ResultCode = MsgBox("本模式仅适用于扫描图片型Pdf页面的自定义旋转角度页面旋转；非扫描型Pdf的页面将被全部转换为图片型页面！" & vbCrLf & "仍然启用本模式吗？", vbYesNo + vbExclamation, "消息")
            If ResultCode = vbNo Then
                ' Answering No unchecks the box, which re-runs this handler and resets the angle
                ' to 0.
                ChRotateAnyAngle.Checked = False
            End If
        End If
    End Sub
End Class
