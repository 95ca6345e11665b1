' Switches the form's panels and controls between processing tasks and PDF merge modes, and runs
' an external converter for image-to-PDF work. Choosing a task first resets the shared controls
' and clears the file grid. It then shows that task's group box at Grp1's position. Many
' assignments here raise other handlers in this file: ChSaveAs, CmbPdfRenameRule, and CmbFunction
' and CmbPdfMergeMode resetting themselves to 0. The order of those assignments therefore decides
' the final control state. ConvertImgToPdf waits, while still pumping messages, until the
' converter exits or the abort flag is raised.
Imports System.Management
Imports System.Printing
Imports System.Drawing.Text
Imports System.Diagnostics

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every task change, including the nested run caused by resetting SelectedIndex to 0
    ''' below, and each run wipes the grid rows, so switching tasks discards the loaded file list.
    ''' </summary>
    Private Sub CmbFunction_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbFunction.SelectedIndexChanged
        ' Task 8 hides this form behind Form2 and pumps messages every half second until
        ' FormUnloaded becomes True, then shows this form again and continues into the reset and
        ' the Case Else layout.
        If CmbFunction.SelectedIndex = 8 Then
            FormUnloaded = False
            Me.Hide()
            Form2.Show()

            Do
                Sleep(500)
                Application.DoEvents()
            Loop Until FormUnloaded = True
            MyBase.Show()
        ElseIf CmbFunction.SelectedIndex > 3 And Val(CmbFunction.Items(CmbFunction.SelectedIndex)) = 0 Then
            MsgBox("该功能模块尚未开通，敬请期待!如有需要，请报告定制开通！", vbCritical, "消息")
            CmbFunction.SelectedIndex = 0
        End If
        LWaterPre.Visible = False
        PicFor.Visible = False
        ChKeepDir.Checked = False
        ChKeepDir.Enabled = False
        PicPre.Visible = False
        LHidePre.Visible = False
        PageGrid.Columns(6).HeaderText = "视频数"
        ' The narrowest width (what .NET makes of 0; Mono throws for it) hides column 6. Only task 4 renames its header.
        PageGrid.Columns(6).Width = PageGrid.Columns(6).MinimumWidth
        MenuSubAddFiles.Text = MenuSubAddFiles.Tag
        MenuSubReadFiles.Text = MenuSubReadFiles.Tag
        ChPdfImage.Checked = False
        Grp1.Visible = False
        Grp2.Visible = False
        Grp3.Visible = False
        Grp4.Visible = False
        Grp5.Visible = False
        Grp6.Visible = False
        Grp7.Visible = False

        ChSaveAs.Enabled = True
        ChSaveAs.Checked = True
        ChKeepDir.Checked = False
        ChSubFolder.Checked = False
        ChDelAfterMergeOrConvert.Checked = False
        ChPdfMergeFromPics.Checked = False
        ' Evaluated before the Select, so it uses the newly chosen index: the menu shows only for
        ' task 2 with ChMergeAfter checked.
        MenuOpMergerMedia.Visible = CmbFunction.SelectedIndex = 2 And ChMergeAfter.Checked
        MenuOpRun.Text = "执行(&R)"
        PageGrid.Columns(1).Width = 400
        PageGrid.Columns(8).Width = 200
        PageGrid.Rows.Clear()
        CmdWaterPre.Tag = ""
        CmdWaterPre.Tag = ""
        ChSaveAs.Enabled = True
        ChMergeNAsOne.Checked = False
        ChMergeNAsOne.Enabled = False
        NMerge.Value = 2

        ' Each task's group is moved onto Grp1's spot so all panels share one place; Case 1 leaves
        ' Grp1 where it is, and any other index, including 0 and 8, puts Grp1 back at (13, 78).
        Select Case CmbFunction.SelectedIndex
            Case 7
                Grp7.Location = New Point(Grp1.Location.X, Grp1.Location.Y)
                Grp7.Visible = True
                PCavas.Image = RotOpacityBitmap
                Exit Select
            Case 6
                Grp6.Location = New Point(Grp1.Location.X, Grp1.Location.Y)
                MenuOpRun.Text = "查找(&R)"
                Grp6.Visible = True
                Exit Select
            Case 5
                ChSaveAs.Checked = True
                ' ChSaveAs was checked first, so its handler has already enabled the output folder
                ' before the box is locked.
                ChSaveAs.Enabled = False
                Grp5.Visible = True
                Grp5.Location = New Point(Grp1.Location.X, Grp1.Location.Y)
                MenuOpRun.Text = "转换(&R)"
                CmbPdfConvertTo.SelectedIndex = 0
                Exit Select
            Case 2
                MenuOpRun.Text = "提取(&R)"
                Grp2.Location = New Point(Grp1.Location.X, Grp1.Location.Y)
                Grp2.Visible = True
                PageGrid.Columns(1).Width = 300
                PageGrid.Columns(8).Width = 300
                Exit Select
            Case 3
                Grp3.Location = New Point(Grp1.Location.X, Grp1.Location.Y)
                Grp3.Visible = True
                CmbPageHandle.SelectedIndex = 0
                ' Called directly because setting SelectedIndex to 0 raises no change event when
                ' it is already 0, and the page-handling controls must still be set up.
                CmbPageHandle_SelectedIndexChanged(sender, e)
                Exit Select
            Case 1
                MenuOpRun.Text = "合并(&R)"
                Grp1.Visible = True
                ChMergeNAsOne.Enabled = True
                Exit Select
            Case 4
                NPrintCopies.Value = 1
                Grp4.Visible = True
                PageGrid.Columns(6).HeaderText = "份数"
                ChSaveAs.Enabled = False
                Grp4.Location = New Point(Grp1.Location.X, Grp1.Location.Y)
                Exit Select
            Case Else
                Grp1.Visible = True
                Grp1.Location = New Point(13, 78)
                Exit Select
        End Select
    End Sub

    Private Sub ChSaveAs_CheckedChanged(sender As Object, e As EventArgs) Handles ChSaveAs.CheckedChanged
        TOutputDir.Enabled = ChSaveAs.Checked
        MenuSubOutputDir.Enabled = ChSaveAs.Checked
        ChKeepDir.Enabled = ChSaveAs.Checked
        ' KeepDir is cleared on every toggle, whichever way, and stays disabled while saving in
        ' place.
        ChKeepDir.Checked = False
        If TOutputDir.Enabled = True Then
            TOutputDir.SelectAll()
            TOutputDir.Focus()
        End If
    End Sub

    Private Sub ChPdfMergeFromPics_CheckedChanged(sender As Object, e As EventArgs) Handles ChPdfMergeFromPics.CheckedChanged
        ' Per-picture output is offered only while merging from pictures and when merge mode 3 is
        ' not selected.
        ChEachPicToPdf.Enabled = ChPdfMergeFromPics.Checked And Not (CmbPdfMergeMode.SelectedIndex = 3)
        ChEachPicToPdf.Checked = False
        ' For task 1, a toggle clears the grid, the three PDF lists and their counters so no
        ' entries of the other file type remain; the label shows its Tag text followed by 0.
        If CmbFunction.SelectedIndex = 1 Or CmbFunction.SelectedIndex = 1 Or CmbFunction.SelectedIndex = 1 Then
            PageGrid.Rows.Clear()
            CmdWaterPre.Tag = ""
            LFilesList.Text = LFilesList.Tag & 0
            CmbAPdfList.Items.Clear()
            CmbBPdfList.Items.Clear()
            CmbCPdfList.Items.Clear()
            CmdAPdf.Text = "+...0"
            CmdBPdf.Text = "+...0"
            CmdCPdf.Text = "+...0"
        End If

        ' Picture merge takes precedence over ChPdfImage for the menu captions; with neither
        ' checked, the Tag values restore the default captions.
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

        ' Picture merge excludes ChPdfImage and ChMergeNAsOne, so checking it turns both off.
        If ChPdfMergeFromPics.Checked Then
            ChPdfImage.Checked = False
            ChMergeNAsOne.Checked = False
        End If
    End Sub

    Private Sub ChCPdfList_CheckedChanged(sender As Object, e As EventArgs) Handles ChCPdfList.CheckedChanged
        CmbCPdfList.Enabled = ChCPdfList.Checked
        CmdCPdf.Enabled = ChCPdfList.Checked
        ' D is cleared on every change and is usable only while C is checked, so D can never stay
        ' on without C.
        ChDPdfList.Checked = False
        ChDPdfList.Enabled = ChCPdfList.Checked
    End Sub

    Private Sub CmbPdfMergeMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbPdfMergeMode.SelectedIndexChanged
        ' Every mode change first returns all merge controls to a common base state; the Select
        ' then enables only what the chosen mode needs.
        ChPdfMergeFromPics.Checked = False
        CmbAPdfList.Enabled = False
        CmbBPdfList.Enabled = False
        CmbCPdfList.Enabled = False
        ChPdfImage.Checked = False
        CmdAPdf.Enabled = False
        CmdBPdf.Enabled = False
        CmdCPdf.Enabled = False
        ChCPdfList.Enabled = False
        ChCPdfList.Checked = False
        TMergePdfName.Enabled = True
        CmbPdfRenameRule.Enabled = False
        ' Set while CmbPdfRenameRule is disabled, so its handler keeps rule 0 and enables
        ' TMergePdfName.
        CmbPdfRenameRule.SelectedIndex = 0
        ChEachPicToPdf.Checked = False
        ChEachPicToPdf.Enabled = False
        ChDelAfterMergeOrConvert.Checked = False
        ChPdfMergeFromPics.Checked = False
        ChSaveInsitu.Checked = False
        CmbAPdfList.Items.Clear()
        CmdAPdf.Text = "+...0"
        CmdAPdf.Tag = "0"
        ChSaveAs.Enabled = True
        ChSaveAs.Checked = True
        ChMergeNAsOne.Checked = False
        ChMergeNAsOne.Enabled = False
        NMerge.Value = 2
        Select Case CmbPdfMergeMode.SelectedIndex
            Case 0
                ChSaveAs.Checked = True
                ChSaveAs.Enabled = True
            Case 1
                ChSaveAs.Checked = True
                ChSaveAs.Enabled = False
                ChMergeNAsOne.Enabled = True
            Case 2
                CmbAPdfList.Enabled = True
                CmdAPdf.Enabled = True
                CmbPdfRenameRule.Enabled = True
                ' Raises the rename-rule handler, which disables TMergePdfName for rule 1, so the
                ' focus step below does nothing in mode 2.
                CmbPdfRenameRule.SelectedIndex = 1
                ChSaveAs.Checked = False
                ChSaveAs.Enabled = False
            Case 3
                CmbAPdfList.Enabled = True
                CmbBPdfList.Enabled = True
                CmdAPdf.Enabled = True
                CmdBPdf.Enabled = True
                ChCPdfList.Enabled = True
                TMergePdfName.Enabled = False
                ChSaveAs.Checked = True
                ChSaveAs.Enabled = False
        End Select
        If TMergePdfName.Enabled = True Then
            TMergePdfName.SelectAll()
            TMergePdfName.Focus()
        End If

        ' Checked after the Select; resetting to 0 re-enters this handler, which reapplies mode
        ' 0's settings over those of the rejected mode before the Beep.
        If CmbPdfMergeMode.Text.Contains("定制") Then
            MsgBox("功能尚未开通，敬请期待！有需求请报告定制！", vbCritical, "消息")
            CmbPdfMergeMode.SelectedIndex = 0
            Beep()
        End If
    End Sub

    Private Sub CmbPdfRenameRule_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbPdfRenameRule.SelectedIndexChanged
        ' Rule 0 is allowed only while the box is disabled; when enabled it is bumped to 1, which
        ' re-enters this handler before the line below runs.
        If CmbPdfRenameRule.SelectedIndex = 0 And CmbPdfRenameRule.Enabled Then
            CmbPdfRenameRule.SelectedIndex = 1
            Beep()
        End If
        ' The custom name box is usable only for rules 0 and 3; e.g. rule 1 or 2 disables it.
        TMergePdfName.Enabled = CmbPdfRenameRule.SelectedIndex = 0 Or CmbPdfRenameRule.SelectedIndex = 3
        If TMergePdfName.Enabled = True Then
            TMergePdfName.SelectAll()
            TMergePdfName.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Runs Convert.exe from AppPath on one image and returns True only when the process exits with
    ''' code 0; an abort or a trapped error gives False.
    ''' </summary>
    Private Function ConvertImgToPdf(InputImageFile As String, OutputPdfFile As String) As Boolean
        Dim ImageToPdfConverterProcess As New Process
        ' Both paths are quoted so spaces survive, e.g. C:\a b.png and C:\a b.pdf become "C:\a
        ' b.png" "C:\a b.pdf".
        ImageToPdfConverterProcess.StartInfo.Arguments = """" & InputImageFile & """ """ & OutputPdfFile & """"
        ' When Convert.exe is missing it is made by copying Convert.dll; when it already exists
        ' the error trap is never set, so a failed Start raises to the caller.
        If Dir(AppPath & "/Convert.exe") = "" Then
            ' From here to the end of the function, a runtime error, including a failed copy or a
            ' failed Start, ends the conversion and returns False.
            On Error GoTo ConvertFailed
            FileCopy(AppPath & "/Convert.dll", AppPath & "/Convert.exe")
        End If

        ImageToPdfConverterProcess.StartInfo.CreateNoWindow = True
        ImageToPdfConverterProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
        ImageToPdfConverterProcess.StartInfo.FileName = AppPath & "/Convert.exe"
        ImageToPdfConverterProcess.Start()

        ' A busy loop with no sleep that keeps the UI responsive; it also ends when
        ' GetPrintingInfos.Abort becomes True.
        Do Until ImageToPdfConverterProcess.HasExited Or GetPrintingInfos.Abort
            Application.DoEvents()
        Loop
        ' On abort the converter is killed and the result keeps the Boolean default, False.
        If Not ImageToPdfConverterProcess.HasExited Then
            ImageToPdfConverterProcess.Kill()
        Else
            ConvertImgToPdf = ImageToPdfConverterProcess.ExitCode = 0
        End If
        ' The process object is disposed on both the normal and the error exit.
        ImageToPdfConverterProcess.Dispose()
        Exit Function
ConvertFailed:
        ImageToPdfConverterProcess.Dispose()
        ConvertImgToPdf = False
    End Function
End Class
