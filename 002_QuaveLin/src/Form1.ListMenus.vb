' Handlers for a form that keeps a grid of files and three side lists, A, B and C, filled from
' file dialogs. The two page-count commands walk the grid row by row. They open a PDF with
' Aspose.Pdf only when its count cell is still 0, cache the count in the grid, and then either
' rename the file or write a tab-separated report. Both call VIPLogin first; without login their
' loops stop about halfway down the grid. Long loops share GetPrintingInfos.Abort as a stop flag
' and wrap their work in SetControlsState, while HasUnload keeps the close paths from prompting
' twice.
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each row's path is rebuilt from cells 3, 1 and 2 as folder/name.ext. A row holding C:\a,
    ''' report and pdf opens C:\a/report.pdf, and with 12 pages it is renamed to
    ''' C:\a/report(共12页).pdf.
    ''' </summary>
    Private Sub MenuOpAddPagesInfo_Click(sender As Object, e As EventArgs) Handles MenuOpAddPagesInfo.Click
        If Grp1.Visible And ChPdfMergeFromPics.Checked Then
            Beep() : Exit Sub
        ElseIf PageGrid.Rows.Count < 1 Then
            MsgBox("请先添加待处理的Pdf文档入列表！", MsgBoxStyle.Critical, "消息") : Exit Sub
        End If
        ' VLD is ByRef, so passing 通用.IsValidated lets a successful login change it before the
        ' half-list check at the end of the loop.
        VIPLogin(通用.IsValidated, "您尚未会员登录，将只处理列表文件的一半即提前终止处理。")
        Dim PDFName As String, DocPDF As Aspose.Pdf.Document, OldPN As Integer, NP As Long
        SetControlsState(True) : Application.DoEvents() : GetPrintingInfos.Abort = False
        For I = 0 To PageGrid.Rows.Count - 1
            OldPN = 0
            ' An empty count cell converts to 0 through CInt, which sends the row to the
            ' open-and-count branch; a cached nonzero count skips opening the file.
            OldPN = CInt(PageGrid.Rows(I).Cells(4).Value)
            PDFName = PageGrid.Rows(I).Cells(3).Value & "/" & PageGrid.Rows(I).Cells(1).Value & "." & PageGrid.Rows(I).Cells(2).Value
            If OldPN = 0 Then
                ' The document is disposed before the Rename below, so the file is not still open
                ' when it is renamed. A file that does not open keeps 0, is not renamed, and its
                ' status cell says why.
                On Error Resume Next
                DocPDF = New Aspose.Pdf.Document(PDFName) : DocPDF.Decrypt() : OldPN = DocPDF.Pages.Count : DocPDF.Dispose()
                ' The On Error statement just above cleared Err, so this check sees only a failure
                ' from opening, decrypting or counting this file.
                If Err.Number <> 0 Then OldPN = 0 : PageGrid.Rows(I).Cells(8).Value = Err.Description
                PageGrid.Rows(I).Cells(4).Value = OldPN
            End If
            NP += OldPN
            ' Integer percentage of rows visited: index 2 of 4 rows gives (3/4)*100 = 75.
            PrintProgressBar.Value = ((I + 1) / PageGrid.Rows.Count) * 100
            ' Errors here are skipped instead of raised. That includes a failed Rename.
            On Error Resume Next
            If OldPN <> 0 Then Rename(PDFName, PageGrid.Rows(I).Cells(3).Value & "/" & PageGrid.Rows(I).Cells(1).Value & "(共" & OldPN & "页)." &
                    PageGrid.Rows(I).Cells(2).Value)
            On Error Resume Next
            ' On the first row Rows(-1) raises, and the active On Error Resume Next moves on to
            ' the next statement, so the current row is still selected and scrolled into view.
            PageGrid.Rows(I - 1).Selected = False : PageGrid.Rows(I).Selected = True : PageGrid.FirstDisplayedScrollingRowIndex = I
            ' Lets queued UI events run, so GetPrintingInfos.Abort can change between rows.
            Application.DoEvents()
            ' And binds tighter than Or, so this reads (not validated and I >= Count \ 2) or
            ' Abort. Without login and 5 rows, 5 \ 2 = 2, so rows 0 to 2 are handled and the loop
            ' exits after the third.
            If 通用.IsValidated = False And I >= (PageGrid.Rows.Count \ 2) Or GetPrintingInfos.Abort Then PageGrid.Rows(I).Selected = False : Exit For
        Next
        ' Cleared so that a stop request does not carry over to the next command.
        GetPrintingInfos.Abort = False
        ResultCode = MsgBox("用Pdf文件页数附加更名处理完毕!列表Pdf文件共有" & NP & "页！", MsgBoxStyle.Information, "消息")
        SetControlsState(False)
        PageGrid.Rows(PageGrid.Rows.Count - 1).Selected = False : PageGrid.Rows(0).Selected = True : PageGrid.FirstDisplayedScrollingRowIndex = 0
    End Sub

    ''' <summary>
    ''' Runs only when VLD is False. On Yes it moves the form toward the right of the screen, sets
    ''' NeedLogin to 1 and waits for that setting to read LoginOK or LoginFail. The result comes
    ''' back through ByRef VLD; the function's own return value is never assigned.
    ''' </summary>
    Private Function VIPLogin(Optional ByRef VLD As Boolean = False, Optional TipText As String = "") As Boolean
        If VLD = False Then
            ResultCode = MsgBox(TipText & vbCrLf & "立即登录？", MsgBoxStyle.Exclamation + vbYesNo, "消息")
            If ResultCode = vbYes Then
                Location = New Point((Screen.PrimaryScreen.Bounds.Width * 0.8), Me.Location.Y)
                SaveSetting("YCEvtarioTools", "Default", "NeedLogin", 1) : Sleep(2000)
                Dim LR As String
                ' DoEvents keeps the form responsive while it polls, and HasUnload lets a closing
                ' form end the wait.
                Do
                    Sleep(200) : LR = GetSetting("YCEvtarioTools", "Default", "NeedLogin") : Application.DoEvents()
                Loop Until LR = "LoginOK" Or LR = "LoginFail" Or HasUnload = True
                Location = New Point(((Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2), Me.Location.Y)
                ' Any result other than LoginOK, including a wait ended by HasUnload, leaves VLD
                ' False.
                VLD = CBool(LR = "LoginOK")
            End If
            ' NeedLogin is reset to 0 whether the user answered Yes or No.
            SaveSetting("YCEvtarioTools", "Default", "NeedLogin", 0)
        End If
    End Function

    ''' <summary>
    ''' Uses the same guards, login and row walk as the rename command, but collects the counts into
    ''' a text file chosen up front. Cancelling the dialog or giving an empty name ends the command
    ''' before any PDF is opened.
    ''' </summary>
    Private Sub MenuOpSavePages_Click(sender As Object, e As EventArgs) Handles MenuOpSavePages.Click
        If Grp1.Visible And ChPdfMergeFromPics.Checked Then
            Beep() : Exit Sub
        ElseIf PageGrid.Rows.Count < 1 Then
            MsgBox("请先添加待处理的Pdf文档入列表！", MsgBoxStyle.Critical, "消息") : Exit Sub
        End If
        VIPLogin(通用.IsValidated, "您尚未会员登录，将只处理列表文件的一半即提前终止处理。")
        Dim PDFName As String = "", PDFNam As String, OldPN As Integer, NP As Long, DocPDF As Aspose.Pdf.Document, SR As String
        SaveFileDG.Title = "请指定要将Pdf页数信息保存到哪个文本文件中"
        SaveFileDG.Filter = "文本文件|*.txt"
        SaveFileDG.FileName = "我的Pdf文件页数记录列表"
        If SaveFileDG.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub
        PDFName = SaveFileDG.FileName
        If PDFName = "" Then Beep() : Exit Sub
        SetControlsState(True) : Application.DoEvents() : SR = "页数" & vbTab & "文件名" : GetPrintingInfos.Abort = False
        For I = 0 To PageGrid.Rows.Count - 1
            PDFNam = PageGrid.Rows(I).Cells(3).Value & "/" & PageGrid.Rows(I).Cells(1).Value & "." & PageGrid.Rows(I).Cells(2).Value
            OldPN = 0 : OldPN = CInt(PageGrid.Rows(I).Cells(4).Value)
            If OldPN = 0 Then
                On Error Resume Next
                DocPDF = New Aspose.Pdf.Document(PDFNam) : DocPDF.Decrypt() : OldPN = DocPDF.Pages.Count
                ' Err was cleared by the On Error statement above, so a nonzero value here comes
                ' only from this file.
                If Err.Number <> 0 Then OldPN = 0 : PageGrid.Rows(I).Cells(8).Value = Err.Description
                PageGrid.Rows(I).Cells(4).Value = OldPN : DocPDF.Dispose()
            End If
            ' Tab-separated report: a header line, one "count, full path" line per processed row
            ' that opened, then the total at 90.
            NP += OldPN : If OldPN <> 0 Then SR &= vbCrLf & OldPN & vbTab & PDFNam
            PrintProgressBar.Value = ((I + 1) / PageGrid.Rows.Count) * 100
            On Error Resume Next
            PageGrid.Rows(I - 1).Selected = False : PageGrid.Rows(I).Selected = True : PageGrid.FirstDisplayedScrollingRowIndex = I
            Application.DoEvents()
            ' Uses the same stop rule as the rename loop.
            If 通用.IsValidated = False And I >= (PageGrid.Rows.Count \ 2) Or GetPrintingInfos.Abort Then PageGrid.Rows(I).Selected = False : Exit For
        Next
        ' For two files of 3 and 5 pages the report reads: the header, then 3<tab>path,
        ' 5<tab>path, then 总页数<tab>8.
        SR &= vbCrLf & "总页数" & vbTab & NP
        ' Error 61 is the runtime's disk-full error. Each pass runs On Error first, which clears
        ' Err, so the loop test sees only this write. Retry writes again and Cancel leaves the
        ' loop. Success or any other error also ends the loop, with no message.
        Do
            On Error Resume Next : File.WriteAllText(PDFName, SR)
            If Err().Number = 61 Then
                ' The drive letter in the message is the first character of the chosen path.
                ResultCode = MsgBox(PDFName.Substring(0, 1) & "盘空间不足，请释放磁盘空间后重试保存！", MsgBoxStyle.Exclamation + vbRetryCancel, "消息")
                If ResultCode = vbCancel Then Exit Do
            End If
        Loop Until Err().Number <> 61
        ResultCode = MsgBox("Pdf页数保存完毕!列表Pdf文件共有" & NP & "页！" & vbCrLf & "是——打开输出目录" & vbCrLf & "否——打开保存结果文件",
                    MsgBoxStyle.Information + vbYesNoCancel, "消息")
        Dim DIR, F As String : DIR = Path.GetDirectoryName(PDFName) : F = Path.GetFileName(PDFName)
        ' No opens Explorer with the file selected and also opens the report from its folder
        ' through ShellExecute. Yes only opens Explorer, and Cancel opens nothing.
        If ResultCode = vbNo Then Shell("explorer.exe /select,""" & PDFName & """", AppWinStyle.NormalFocus) : _
            ShellExecute(0, "open", F, "", DIR, 1)
        If ResultCode = vbYes Then Shell("explorer.exe /select,""" & PDFName & """", AppWinStyle.NormalFocus)
        SetControlsState(False) : GetPrintingInfos.Abort = False
        PageGrid.Rows(PageGrid.Rows.Count - 1).Selected = False : PageGrid.Rows(0).Selected = True : PageGrid.FirstDisplayedScrollingRowIndex = 0
    End Sub

    ''' <summary>
    ''' ChPdfMergeFromPics limits the filter to pictures, ChPdfImage allows pictures and PDFs, and
    ''' otherwise only PDFs are offered.
    ''' </summary>
    Private Sub CmdCPdf_Click(sender As Object, e As EventArgs) Handles CmdCPdf.Click
        If ChPdfMergeFromPics.Checked Then
            FileOpen.Title = "添加待配对拼合的图片文件" : FileOpen.Filter = "图片|*.jpeg;*.jpg;*.png;*.gif;*.bmp"
        Else
            If ChPdfImage.Checked Then FileOpen.Title = "添加待配对拼合的图片或Pdf文件" : _
                FileOpen.Filter = "图片|*.jpeg;*.jpg;*.png;*.gif;*.bmp;*.pdf" Else _
            FileOpen.Title = "添加待配对拼合的Pdf文件" : FileOpen.Filter = "Pdf|*.pdf"
        End If
        FileOpen.Multiselect = True : If FileOpen.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub
        SetControlsState(True) : CmdCPdf.Enabled = False
        Dim PDFCount As Long
        For Each PDF As String In FileOpen.FileNames
            PDFCount += 1 : CmbCPdfList.Items.Add(PDF) : CmbCPdfList.SelectedIndex = 0
            ' The Tag and caption carry the list size: with 2 items already listed and 3 picked,
            ' the caption ends as +...5.
            CmdCPdf.Tag = CmbCPdfList.Items.Count : CmdCPdf.Text = "+..." & CmdCPdf.Tag
        Next
        MsgBox("文件添加完毕！", MsgBoxStyle.Information, "消息")
        CmdCPdf.Enabled = True : SetControlsState(False)
    End Sub

    Private Sub MenuSubFilesClear_Click(sender As Object, e As EventArgs) Handles MenuSubFilesClear.Click
        If PageGrid.Rows.Count = 0 Then Beep() : Exit Sub
        ResultCode = MsgBox("清空文件列表？", MsgBoxStyle.Exclamation + vbOKCancel + vbDefaultButton2, "消息")
        ' OK also resets the preview tag and shows 0 files.
        If ResultCode = vbOK Then PageGrid.Rows.Clear() : CmdWaterPre.Tag = "" : LFilesList.Text = LFilesList.Tag & 0
    End Sub

    Private Sub MenuSubAddFiles_Click(sender As Object, e As EventArgs) Handles MenuSubAddFiles.Click
        ' For function 5 the filter follows the conversion target: 0 to 5 PDF, 6 Word, 7 text, 8
        ' pictures, 9 multi-page TIFF. A higher index keeps the dialog's previous title and
        ' filter.
        If CmbFunction.SelectedIndex = 5 Then
            If CmbPdfConvertTo.SelectedIndex <= 5 Then
                FileOpen.Title = "添加Pdf文件入列表" : FileOpen.Filter = "Pdf|*.pdf"
            ElseIf CmbPdfConvertTo.SelectedIndex = 6 Then
                FileOpen.Title = "添加Word文档入列表" : FileOpen.Filter = "Word|*.doc;*.docx"
            ElseIf CmbPdfConvertTo.SelectedIndex = 7 Then
                FileOpen.Title = "添加文本文件入列表" : FileOpen.Filter = "文本文件|*.txt"
            ElseIf CmbPdfConvertTo.SelectedIndex = 8 Then
                FileOpen.Title = "添加图片文件入列表" : FileOpen.Filter = "图片|*.jpg;*.jpeg;*.png;*.gif;*.tif;*.tiff;*.bmp"
            ElseIf CmbPdfConvertTo.SelectedIndex = 9 Then
                FileOpen.Title = "添加多页Tiff图片文件入列表" : FileOpen.Filter = "Tiff图片|*.tiff;*.tif"
            End If
        Else
            If ChPdfMergeFromPics.Checked And CmbFunction.SelectedIndex = 1 Then
                FileOpen.Title = "添加图片文件入列表" : FileOpen.Filter = "图片|*.jpg;*.jpeg;*.png;*.gif;*.tif;*.tiff;*.bmp"
            ElseIf ChPdfImage.Checked And CmbFunction.SelectedIndex = 1 Then
                FileOpen.Title = "添加图片或Pdf文件入列表" : FileOpen.Filter = "图片、Pdf|*.jpg;*.jpeg;*.png;*.gif;*.tif;*.tiff;*.bmp;*.pdf"
            ElseIf CmbFunction.SelectedIndex = 4 Then
                If OptPrintPdf.Checked Then
                    FileOpen.Title = "添加待打印的Pdf文件入列表" : FileOpen.Filter = "Pdf|*.pdf"
                ElseIf OptWord.Checked Then
                    FileOpen.Title = "添加待打印的Word文件入列表" : FileOpen.Filter = "Word|*.doc;*.docx"
                Else
                    FileOpen.Title = "添加待打印的Pdf、Word文件入列表" : FileOpen.Filter = "Pdf和Word|*.doc;*.docx;*.pdf"
                End If
            Else
                FileOpen.Title = "添加Pdf文件入列表" : FileOpen.Filter = "Pdf|*.pdf"
            End If
        End If
        FileOpen.Multiselect = True : If FileOpen.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub
        Dim PC As Integer = FileOpen.FileNames.Count, PN, P, PT As String
        Dim AddedCount As Integer
        ' On an empty grid Rows(0) raises and is skipped, and this On Error Resume Next stays in
        ' force for the rest of the handler.
        On Error Resume Next : PageGrid.Rows(0).Selected = False
        ' Each file becomes one row: a check mark in column 0, then the name, the extension
        ' without its dot (Mid from the second character turns .pdf into pdf) and the folder. The
        ' count and status cells stay empty, so the page-count commands will open the file.
        If PC = 1 Then
            PN = Path.GetFileNameWithoutExtension(FileOpen.FileName)
            P = Path.GetDirectoryName(FileOpen.FileName) : PT = Mid(Path.GetExtension(FileOpen.FileName), 2)
            PageGrid.Rows.Add("√") : PageGrid.Rows(PageGrid.Rows.Count - 1).Cells(1).Value = PN
            PageGrid.Rows(PageGrid.Rows.Count - 1).Cells(2).Value = PT : PageGrid.Rows(PageGrid.Rows.Count - 1).Cells(3).Value = P
            LFilesList.Text = LFilesList.Tag & PageGrid.Rows.Count : On Error Resume Next
            PageGrid.Rows(PageGrid.Rows.Count - 2).Selected = False : PageGrid.Rows(PageGrid.Rows.Count - 1).Selected = True
            PageGrid.FirstDisplayedScrollingRowIndex = PageGrid.Rows.Count - 1
        Else
            ' While several files are added, the menus and grid are locked and Stop is shown, so
            ' GetPrintingInfos.Abort can cut the add short.
            GetPrintingInfos.Abort = False : MenuFiles.Enabled = False : MenuOperations.Enabled = False : MenuStop.Visible = True
            CmbFunction.Enabled = False : PageGrid.Enabled = False
            For Each FN As String In FileOpen.FileNames
                PN = Path.GetFileNameWithoutExtension(FN) : P = Path.GetDirectoryName(FN) : PT = Mid(Path.GetExtension(FN), 2)
                PageGrid.Rows.Add("√") : PageGrid.Rows(PageGrid.Rows.Count - 1).Cells(1).Value = PN
                PageGrid.Rows(PageGrid.Rows.Count - 1).Cells(2).Value = PT : PageGrid.Rows(PageGrid.Rows.Count - 1).Cells(3).Value = P
                LFilesList.Text = LFilesList.Tag & PageGrid.Rows.Count : On Error Resume Next
                PageGrid.Rows(PageGrid.Rows.Count - 2).Selected = False : PageGrid.Rows(PageGrid.Rows.Count - 1).Selected = True
                PageGrid.FirstDisplayedScrollingRowIndex = PageGrid.Rows.Count - 1
                ' 3 of 8 files gives 37.5, which the Integer assignment rounds to 38.
                AddedCount += 1 : PrintProgressBar.Value = 100 * AddedCount / PC : Application.DoEvents()
                If GetPrintingInfos.Abort Then Exit For
            Next
            MsgBox("文件添加完毕！", MsgBoxStyle.Information, "消息")
            PageGrid.Rows(PageGrid.Rows.Count - 1).Selected = False : PageGrid.Rows(0).Selected = True : PageGrid.FirstDisplayedScrollingRowIndex = 0
            MenuFiles.Enabled = True : MenuOperations.Enabled = True : MenuStop.Visible = False : CmbFunction.Enabled = False
            ' Abort is left True here. The page-count commands reset it to False before their
            ' loops, so it does not stop them.
            PageGrid.Enabled = True : GetPrintingInfos.Abort = True : PrintProgressBar.Value = 0
        End If
        ' Re-enables the function box on both the single-file and multi-file paths.
        CmbFunction.Enabled = True
    End Sub

    ''' <summary>
    ''' Starts at PreFolder. A chosen path updates the text box and PreFolder and is saved as a
    ''' setting under a different application name than the login and exit flags.
    ''' </summary>
    Private Sub MenuSubOutputDir_Click(sender As Object, e As EventArgs) Handles MenuSubOutputDir.Click
        With FO
            .Description = "指定输出保存目录" : .ShowNewFolderButton = True : .SelectedPath = PreFolder
            If .ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub
            If .SelectedPath <> "" Then TOutputDir.Text = .SelectedPath : PreFolder = .SelectedPath : _
                SaveSetting("TordeLinTools", "Default", "PreFolder", PreFolder)
        End With
    End Sub

    Private Sub MenuSubCloseReturn_Click(sender As Object, e As EventArgs) Handles MenuSubCloseReturn.Click
        If HasUnload Then Exit Sub
        ResultCode = MsgBox("关闭窗体并返回主主界面？", MsgBoxStyle.Exclamation + vbOKCancel + vbDefaultButton2, "消息")
        If ResultCode = vbCancel Then Beep() : Exit Sub
        ' HasUnload is set before Application.Exit, so the FormClosing that Exit raises returns at
        ' once instead of asking again.
        SaveSetting("YCEvtarioTools", "Default", "AppOver", 1) : HasUnload = True : Application.Exit()
    End Sub


    ''' <summary>
    ''' Cancel sets e.Cancel and keeps the form open. On OK the handler deletes two helper
    ''' executables from the app folder, sets AppOver to 1, kills processes with the two
    ''' background-print names and exits.
    ''' </summary>
    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If HasUnload Then Exit Sub
        ResultCode = MsgBox("关闭窗体并返回主主界面？", MsgBoxStyle.Exclamation + vbOKCancel + vbDefaultButton2, "消息")
        If ResultCode = vbCancel Then e.Cancel = True : Exit Sub
        On Error Resume Next : Kill(通用.AppPath & "/CutMedia32.exe")
        On Error Resume Next : SaveSetting("YCEvtarioTools", "Default", "AppOver", 1)
        On Error Resume Next : Kill(通用.AppPath & "/Convert.exe") : HasUnload = True
        Dim ps As Process()
        ' Errors from Kill fall under the On Error Resume Next still in force.
        ps = Process.GetProcessesByName("YCBackPrint")
        For Each PsP As Process In ps
            PsP.Kill()
        Next
        ps = Process.GetProcessesByName("YCBackPrintController")
        For Each PsP As Process In ps
            PsP.Kill()
        Next

        Application.Exit()
    End Sub

    ''' <summary>
    ''' A double-click on the first column header clears every check mark when CheckState is True
    ''' and sets them all otherwise. CheckState then flips for the next double-click.
    ''' </summary>
    Private Sub DG_ColumnHeaderMouseDoubleClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles _
        PageGrid.ColumnHeaderMouseDoubleClick
        If e.ColumnIndex <> 0 Then Exit Sub
        For I = 0 To PageGrid.Rows.Count - 1
            If CheckState Then PageGrid.Rows(I).Cells(0).Value = "" Else PageGrid.Rows(I).Cells(0).Value = "√"
        Next
        CheckState = Not CheckState
    End Sub

    ''' <summary>
    ''' The two dependent boxes are reset and enabled only while this box is checked. In merge mode
    ''' 3 the box will not stay checked: setting Checked to False raises this handler again, which
    ''' disables both boxes.
    ''' </summary>
    Private Sub ChEachPicToPdf_CheckedChanged(sender As Object, e As EventArgs) Handles ChEachPicToPdf.CheckedChanged
        ChSaveInsitu.Checked = False : ChSaveInsitu.Enabled = ChEachPicToPdf.Checked
        ChToPdfAndMerge.Checked = False : ChToPdfAndMerge.Enabled = ChEachPicToPdf.Checked
        If CmbPdfMergeMode.SelectedIndex = 3 And ChEachPicToPdf.Checked Then ChEachPicToPdf.Checked = False : Beep()
    End Sub

    ''' <summary>
    ''' Mode 2 adds one folder per click, and mode 3 adds files with the same filter rules as the B
    ''' and C lists. Other modes do nothing.
    ''' </summary>
    Private Sub CmdAPdf_Click(sender As Object, e As EventArgs) Handles CmdAPdf.Click
        If CmbPdfMergeMode.SelectedIndex = 2 Then 'From Folders
            FO.Description = "请添加待合并Pdf的来源的主文件夹"
            If FO.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub
            If FO.SelectedPath <> "" Then CmbAPdfList.Items.Add(FO.SelectedPath) : CmbAPdfList.SelectedIndex = 0 : _
                CmdAPdf.Tag = CmbAPdfList.Items.Count : CmdAPdf.Text = "+..." & CmdAPdf.Tag
        ElseIf CmbPdfMergeMode.SelectedIndex = 3 Then 'From Pdfs
            If ChPdfMergeFromPics.Checked Then
                FileOpen.Title = "添加待配对拼合的图片文件" : FileOpen.Filter = "图片|*.jpeg;*.jpg;*.png;*.gif;*.bmp"
            Else
                If ChPdfImage.Checked Then _
                        FileOpen.Title = "添加待配对拼合的图片或Pdf文件" : _
                        FileOpen.Filter = "图片|*.jpeg;*.jpg;*.png;*.gif;*.bmp;*.pdf" Else _
                    FileOpen.Title = "添加待配对拼合的Pdf文件" : FileOpen.Filter = "Pdf|*.pdf"
            End If
            FileOpen.Multiselect = True : If FileOpen.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub
            SetControlsState(True) : CmdAPdf.Enabled = False
            Dim PDFCount As Long
            For Each PDF As String In FileOpen.FileNames
                PDFCount += 1 : CmbAPdfList.Items.Add(PDF) : CmbAPdfList.SelectedIndex = 0
                CmdAPdf.Tag = CmbAPdfList.Items.Count : CmdAPdf.Text = "+..." & CmdAPdf.Tag
            Next
            MsgBox("文件添加完毕！", MsgBoxStyle.Information, "消息") : CmdAPdf.Enabled = True : SetControlsState(False)
        End If
    End Sub

    Private Sub CmdBPdf_Click(sender As Object, e As EventArgs) Handles CmdBPdf.Click
        If ChPdfMergeFromPics.Checked Then
            FileOpen.Title = "添加待配对拼合的图片文件" : FileOpen.Filter = "图片|*.jpeg;*.jpg;*.png;*.gif;*.bmp"
        Else
            If ChPdfImage.Checked Then FileOpen.Title = "添加待配对拼合的图片或Pdf文件" : _
                FileOpen.Filter = "图片|*.jpeg;*.jpg;*.png;*.gif;*.bmp;*.pdf" Else _
            FileOpen.Title = "添加待配对拼合的Pdf文件" : FileOpen.Filter = "Pdf|*.pdf"
        End If
        FileOpen.Multiselect = True : If FileOpen.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub
        SetControlsState(True) : CmdBPdf.Enabled = False
        Dim PDFCount As Long
        For Each PDF As String In FileOpen.FileNames
            PDFCount += 1 : CmbBPdfList.Items.Add(PDF) : CmbBPdfList.SelectedIndex = 0
            CmdBPdf.Tag = CmbBPdfList.Items.Count : CmdBPdf.Text = "+..." & CmdBPdf.Tag
        Next
        MsgBox("文件添加完毕！", MsgBoxStyle.Information, "消息")
        CmdBPdf.Enabled = True : SetControlsState(False)
    End Sub

    ''' <summary>
    ''' Cancel unchecks the box, which raises this handler again; that run returns at the first
    ''' check.
    ''' </summary>
    Private Sub ChDelAfterMergeOrConvert_CheckedChanged(sender As Object, e As EventArgs) Handles _
        ChDelAfterMergeOrConvert.CheckedChanged
        If ChDelAfterMergeOrConvert.Checked = False Then Exit Sub
        ResultCode = MsgBox("处理后确实需要删除源文件？", MsgBoxStyle.Exclamation + vbOKCancel + vbDefaultButton2, "消息")
        If ResultCode = vbCancel Then ChDelAfterMergeOrConvert.Checked = False
    End Sub
    ''' <summary>
    ''' A right click offers to clear a non-empty A list and resets its Tag and caption to 0.
    ''' </summary>
    Private Sub CmdAPdf_MouseUp(sender As Object, e As MouseEventArgs) Handles CmdAPdf.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right And CmbAPdfList.Items.Count > 0 Then
            ResultCode = MsgBox("清空A列表？", MsgBoxStyle.Exclamation + vbOKCancel + vbDefaultButton2, "消息")
            If ResultCode = vbOK Then CmbAPdfList.Items.Clear() : CmdAPdf.Tag = 0 : CmdAPdf.Text = "+...0"
        End If
    End Sub
End Class
