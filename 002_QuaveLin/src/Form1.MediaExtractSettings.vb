Option Explicit On
Imports System.Drawing.Imaging
Imports System.Drawing.Bitmap
Imports System.IO
Imports System.Net
Imports Microsoft.Win32
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub ChDrawAudios_CheckedChanged(sender As Object, e As EventArgs) Handles ChDrawAudios.CheckedChanged
        ' Video extraction may not run alone. If audio and pictures are both off while video is
        ' on, audio is switched back on with a beep. Setting Checked here raises this handler
        ' again, which then finds the rule met.
        If ChDrawAudios.Checked = False And ChDrawVideos.Checked = True And ChDrawPics.Checked = False Then
            Beep()
            ChDrawAudios.Checked = True
        End If
        ' Every audio toggle resets the rename mode and starts the merge and manual-capture
        ' options again from unchecked.
        CmbDrawRenameMode.SelectedIndex = 0
        ChMergeAfter.Enabled = ChDrawAudios.Checked
        ChMergeAfter.Checked = False
        ' Unchecking manual capture raises its own handler, which clears and re-enables the video
        ' and picture boxes.
        ChMamalDrawByAdobe.Checked = False
        ChMamalDrawByAdobe.Enabled = ChDrawAudios.Checked
        ' Data extraction cannot run together with audio, video or picture extraction; turning any
        ' of these on clears it.
        If ChDrawAudios.Checked = True Then ChDrawData.Checked = False
    End Sub

    Private Sub ChMergeAfter_CheckedChanged(sender As Object, e As EventArgs) Handles ChMergeAfter.CheckedChanged
        ' Each merge sub-option mirrors the merge box. Checking merge turns them all on, and
        ' unchecking turns them all off and greys them out.
        ChInsertMute.Checked = ChMergeAfter.Checked
        ChInsertMute.Enabled = ChMergeAfter.Checked And Not ChDrawVideos.Checked And ChDrawAudios.Checked
        ChMergeAndDel.Checked = ChMergeAfter.Checked
        ChInsertMute.Enabled = ChMergeAfter.Checked
        ListBox1.Enabled = ChMergeAfter.Checked
        ChMergeAndDel.Enabled = ChMergeAfter.Checked
        ' Checking merge-all also raises its handler, which ticks every grid row.
        ChDrawAndMergeAll.Checked = ChMergeAfter.Checked
        ChDrawAndMergeAll.Enabled = ChMergeAfter.Checked
    End Sub

    Private Sub ChInsertMute_CheckedChanged(sender As Object, e As EventArgs) Handles ChInsertMute.CheckedChanged
        ' The pause-length list goes back to its first entry whenever mute insertion changes.
        CmbMuteTime.SelectedIndex = 0
        CmbMuteTime.Enabled = ChInsertMute.Checked
    End Sub

    Private Sub ChDrawPics_CheckedChanged(sender As Object, e As EventArgs) Handles ChDrawPics.CheckedChanged
        ' Same video-only rule as in the audio handler.
        If ChDrawAudios.Checked = False And ChDrawVideos.Checked = True And ChDrawPics.Checked = False Then
            Beep()
            ChDrawAudios.Checked = True
        End If
        CmbDrawRenameMode.SelectedIndex = 0
        ' Picture options follow the pictures box and are cleared on every toggle.
        CmbDrawAsImgType.SelectedIndex = 0
        CmbDrawAsImgType.Enabled = ChDrawPics.Checked
        ChFilterSmallmg.Enabled = ChDrawPics.Checked
        ChFilterSmallmg.Checked = False
        ChFilterQRCode.Enabled = ChDrawPics.Checked
        ChFilterQRCode.Checked = False
        If ChDrawPics.Checked = True Then ChDrawData.Checked = False
    End Sub

    Private Sub ChDrawAndMergeAll_CheckedChanged(sender As Object, e As EventArgs) Handles ChDrawAndMergeAll.CheckedChanged
        ' This handler only adds ticks. Unchecking leaves the existing marks in column 0 in place.
        If ChDrawAndMergeAll.Checked = True Then
            For I = 0 To PageGrid.Rows.Count - 1
                PageGrid.Rows.Item(I).Cells.Item(0).Value = "√"
            Next
        End If
    End Sub

    ''' <summary>
    ''' Joins the extracted audio into one file per document row. In merge-all mode it does this for
    ''' every row; otherwise it handles only the current row, using the files already in ListBox1.
    ''' For each row an external cutter runs up to twice: once to make a silent clip and once to
    ''' join the list.
    ''' </summary>
    Private Sub MenuOpMergerMedia_Click(sender As Object, e As EventArgs) Handles MenuOpMergerMedia.Click
        ' The executable exists only while merging. It is copied from the DLL when needed and
        ' deleted at the end.
        If Dir(AppPath & "/CutMedia32.exe") = "" Then
            On Error Resume Next
            FileCopy(AppPath & "/CutMedia32.dll", AppPath & "/CutMedia32.exe")
        End If
        SetControlsState(True)
        Dim CellValue, pt, ptExt, ptMute, tMute, Arguments As String
        Dim MyProcess As Process
        Dim MFLen As Long
        Dim MergeAllTime As String
        Dim MFexts, MFname, AudioDir, MaudioFiles, MaudioFiles2 As String
        pt = ""
        For I = 0 To PageGrid.Rows.Count - 1
            ' For example, with 4 rows, row index 2 sets the bar to 3 / 4 * 100 = 75.
            If ChDrawAndMergeAll.Checked = True Then PrintProgressBar.Value = (I + 1) / PageGrid.Rows.Count * 100
            MFname = ""
            If (ChDrawAndMergeAll.Checked = True) Or (ChDrawAndMergeAll.Checked = False And I = PageGrid.CurrentRow.Index) Then
                CellValue = PageGrid.Rows.Item(I).Cells.Item(1).Value
                If ChDrawAndMergeAll.Checked = True Then
                    ListBox1.Items.Clear()
                    AudioDir = ""
                    MFexts = ""
                    MaudioFiles = PageGrid.Rows.Item(I).Cells.Item(6).Value
                    ResultCode = InStr(MaudioFiles, "|")
                    MFexts = Strings.Left(MaudioFiles, ResultCode - 1)
                    AudioDir = Mid(MaudioFiles, ResultCode + 1)
                    AudioDir = AudioDir & "/提取的音频集/" : MaudioFiles2 = Dir(AudioDir & "*." & MFexts) 'files extracted
                    ' When the extraction subfolder has no matching files, its name is removed
                    ' once and the source folder itself is searched.
                    If MaudioFiles2 = "" Then
                        AudioDir = Replace(AudioDir, "/提取的音频集/", "/", 1, 1)
                        MaudioFiles2 = Dir(AudioDir & "/*." & MFexts)
                    End If
                    If Not MaudioFiles2 = "" And Not MaudioFiles2 = "." And Not MaudioFiles2 = ".." Then
                        Do
                            ListBox1.Items.Add(AudioDir & "/" & MaudioFiles2)
                            ListBox1.SelectedIndex = ListBox1.Items.Count - 1
                            ' Dir() with no argument continues the previous search, so the loop
                            ' collects every match until it returns an empty string.
                            MaudioFiles2 = Dir() 'explore all audio files before added in listbox
                        Loop Until MaudioFiles2 = ""
                    End If
                    ' Rows without audio files are skipped before any process runs.
                    If ListBox1.Items.Count = 0 Then Continue For
                End If
                ptMute = ""
                ' The first listed file sets both the output extension and the folder used to name
                ' the result.
                ptExt = IO.Path.GetExtension(ListBox1.Items(0))
                MFname = ListBox1.Items(0)
                tMute = AppPath & "/MyMute" & ptExt
                ' Val takes the leading number of the combo text. A result of "0" skips making the
                ' silent clip and leaves it out of the list.
                MergeAllTime = Val(CmbMuteTime.Text)
                ' Cuts the first MergeAllTime seconds of Mute.mp3 into a clip with the same
                ' extension as the audio, so the stream-copy join combines files of one format.
                Arguments = "-ss 0 -t " & MergeAllTime & " -i """ & AppPath & "/Mute.mp3"" -y -q:a 0 """ & tMute & """"
                MyProcess = New Process()
                MyProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                MyProcess.StartInfo.Arguments = Arguments
                MyProcess.StartInfo.CreateNoWindow = True
                MyProcess.StartInfo.FileName = AppPath & "/CutMedia32.exe"
                If MergeAllTime <> "0" Then
                    MyProcess.Start()
                    ' DoEvents keeps the window responsive while waiting for the process to exit.
                    Do
                        Application.DoEvents()
                    Loop Until MyProcess.HasExited
                End If
                ' Builds the concat list with one "file '...'" line per audio file. When mute
                ' insertion is on, each line is followed by the silent clip, so the clip also
                ' comes after the last file.
                For J = 0 To ListBox1.Items.Count - 1
                    ptMute = ptMute & "file '" & ListBox1.Items(J) & "'" & vbCrLf
                    If ChInsertMute.Checked = True And MergeAllTime <> "0" Then ptMute = ptMute & "file '" & tMute & "'" & vbCrLf
                Next
                System.IO.File.WriteAllText(AppPath & "/List.txt", ptMute)
                pt = Path.GetDirectoryName(MFname)
                ' The result is written beside the extraction folder. For example,
                ' D:/Books/A/提取的音频集 becomes D:/Books/A(合并的音频).mp3.
                pt = Replace(pt, "/提取的音频集", "(合并的音频)") & ptExt
                Arguments = "-f concat -safe 0 -i """ & AppPath & "/List.txt"" -c copy -y -q:a 0 """ & pt & """"
                MyProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                MyProcess.StartInfo.Arguments = Arguments
                MyProcess.StartInfo.CreateNoWindow = True
                MyProcess.StartInfo.FileName = AppPath & "/CutMedia32.exe"
                MyProcess.Start()
                MFLen = 0
                ' Every 500 ms the partial output size is shown in column 8 in megabytes, rounded
                ' to two places. Errors while the file does not yet exist are ignored.
                Do
                    Sleep(500)
                    On Error Resume Next
                    MFLen = Math.Round(FileLen(pt) / 1024 / 1024, 2)
                    PageGrid.Rows(I).Cells(8).Value = "音频合并中..." & MFLen & "Mb"
                    Application.DoEvents()
                Loop Until MyProcess.HasExited
                MyProcess.Dispose()
                MyProcess = Nothing
                PageGrid.Rows(I).Cells(8).Value = "音频合并Ok:" & MFLen & "Mb"
                ' Removes the first file's whole folder, including every source piece, once
                ' merging is done.
                If ChMergeAndDel.Checked = True Then
                    On Error Resume Next
                    Directory.Delete(Path.GetDirectoryName(MFname), True)
                End If
                ' Single-row mode stops after the current row. In merge-all mode the shared abort
                ' flag can stop the run between rows.
                If ChDrawAndMergeAll.Checked = False Then Exit For
                If GetPrintingInfos.Abort = True Then Exit For
            End If
        Next
        On Error Resume Next
        Kill(AppPath & "/CutMedia32.exe")
        MsgBox("音频合并完毕！", vbInformation, "消息")
        SetControlsState(False)
        PrintProgressBar.Value = 0
    End Sub

    Private Sub ChDrawVideos_CheckedChanged(sender As Object, e As EventArgs) Handles ChDrawVideos.CheckedChanged
        If ChDrawAudios.Checked = False And ChDrawVideos.Checked = True And ChDrawPics.Checked = False Then
            Beep()
            ChDrawAudios.Checked = True
        End If
        CmbDrawRenameMode.SelectedIndex = 0
        If ChDrawVideos.Checked = True Then ChDrawData.Checked = False
    End Sub

    ''' <summary>
    ''' Runs on a worker thread. DownUrl and LocalFile are form fields that must be set before the
    ''' thread starts. The call overwrites an existing file and uses a 2000 ms timeout.
    ''' </summary>
    Private Sub DownloadUrl()
        ' A failed download ends the thread; the window then reports it from the progress.
        On Error Resume Next
        My.Computer.Network.DownloadFile(DownUrl, LocalFile, "", "", False, 2000, True)
    End Sub

    ''' <summary>
    ''' Sends a HEAD request and returns the Content-Length header. If the header is missing or does
    ''' not parse as a 32-bit integer, the function ends without Return and yields 0.
    ''' </summary>
    Private Function GetUrlFileSize(ByVal Url As String) As Long
        Dim urlReq As WebRequest = WebRequest.Create(Url)
        urlReq.Method = "HEAD"
        Using webResponse As WebResponse = urlReq.GetResponse()
            Dim fileSize As Integer
            If Int32.TryParse(webResponse.Headers.Get("Content-Length"), fileSize) Then
                Return fileSize
            End If
        End Using
    End Function

    ''' <summary>
    ''' Turns on manual audio capture through an external PDF application. It requires audio
    ''' extraction and checks that the application is installed, offering to install it if not. It
    ''' then asks the user to confirm the capture steps.
    ''' </summary>
    Private Sub ChMamalDrawByAdobe_CheckedChanged(sender As Object, e As EventArgs) Handles ChMamalDrawByAdobe.CheckedChanged
        If ChMamalDrawByAdobe.Checked = True And ChDrawAudios.Checked = False Then
            Beep()
            ChMamalDrawByAdobe.Checked = False
        End If
        If ChMamalDrawByAdobe.Checked = True Then
            ' VLDAdobe caches a successful check. Once true, the registry is not probed again
            ' here, and the value is also saved to the user settings.
            If VLDAdobe = False Then
                ' Installation is detected only by the presence of this named subkey under
                ' HKLM\SOFTWARE.
                Dim bKeyAdobe = Registry.LocalMachine.OpenSubKey("SOFTWARE").OpenSubKey("ADOBE")
                If bKeyAdobe Is Nothing Then
                    SetControlsState(True)
                    VLDAdobe = False
                    ResultCode = MsgBox("本机未安装Adobe Acrobat Professional 应用程序，功能禁用！" & vbCrLf & "请先安装或者立即下载后安装！" & vbCrLf & "是——立即下载官方试用版" & vbCrLf & _
                                "否——立即下载其他版本", vbYesNoCancel + vbDefaultButton2 + vbCritical, "消息")
                    Dim MyProcess As Process = New Process()
                    MyProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                    MyProcess.StartInfo.CreateNoWindow = True
                    ' The stop menu is shown for Yes and No, so a long install or download can be
                    ' aborted through GetPrintingInfos.Abort.
                    MenuStop.Visible = Not (ResultCode = vbCancel)
                    Application.DoEvents()
                    ' Yes runs the bundled setup program, waits until it exits or is aborted, then
                    ' repeats the registry check.
                    If ResultCode = vbYes Then
                        MyProcess.StartInfo.FileName = AppPath & "/Acrobat_Set-Up.exe"
                        MyProcess.Start()
                        Do
                            Application.DoEvents()
                        Loop Until MyProcess.HasExited = True Or GetPrintingInfos.Abort = True
                        bKeyAdobe = Registry.LocalMachine.OpenSubKey("SOFTWARE").OpenSubKey("ADOBE")
                        If Not bKeyAdobe Is Nothing Then
                            VLDAdobe = True
                            On Error Resume Next
                            SaveSetting("TordeLinTools", "Default", "VLDAdobe", 1)
                        End If
                    ElseIf ResultCode = vbNo Then
                        ' No downloads an archive on a worker thread, unpacks it and runs the
                        ' installer it contains.
                        On Error Resume Next
                        Kill(AppPath & "\AdobeAcrobatPro.rar")
                        DownUrl = "https://downloads.example/downs/AdobeAcrobatPro.rar"
                        LocalFile = AppPath & "\AdobeAcrobatPro.rar"
                        Dim Th As Threading.Thread = New Threading.Thread(New Threading.ThreadStart(AddressOf DownloadUrl))
                        GetPrintingInfos.Abort = False
                        MenuStop.Visible = True 'enable the downloading shut down the program
                        Th.Start() 'start the downloading thread to disk
                        Dim FileLen1, NewFileLen As Long
                        ' Progress is measured against this fixed byte count. For example,
                        ' 93,569,536 bytes on disk gives 50.
                        FileLen1 = 187139072
                        NewFileLen = 0
                        ' The loop ends when the download thread finishes, whether it succeeded or
                        ' failed, or when the user aborts.
                        Do
                            Sleep(500)
                            NewFileLen = FileLen(LocalFile) 'explore the file downloaded longs for now
                            PrintProgressBar.Value = NewFileLen / FileLen1 * 100 'Compute the record percent...show the progressbar
                            Application.DoEvents()
                        Loop Until Th.IsAlive = False Or GetPrintingInfos.Abort = True
                        On Error Resume Next
                        Th.Abort()
                        Th = Nothing
                        ' A bar at 99 or more counts as a complete download; anything less reports
                        ' failure.
                        If PrintProgressBar.Value >= 99 Then 'if download operation adobe installer is ok...
                            ' The archive tool lives in the parent of the application folder,
                            ' found by removing "\QuaveLin" from AppPath. Like the cutter, it is
                            ' copied from a DLL and deleted after use.
                            Dim RarPath = Replace(AppPath, "\QuaveLin", "")
                            On Error Resume Next
                            FileCopy(RarPath & "\Rar.dll", RarPath & "\Rar.exe")
                            MyProcess.StartInfo.CreateNoWindow = True
                            MyProcess.StartInfo.FileName = RarPath & "\Rar.exe"
                            ' Extracts with overwrite into the subfolder that the installer path
                            ' below expects.
                            MyProcess.StartInfo.Arguments = "x """ & LocalFile & """ -y -o """ & AppPath & "\Adobe Acrobat Pro 9\"""
                            MyProcess.Start()
                            Do
                                Application.DoEvents()
                            Loop Until MyProcess.HasExited = True Or GetPrintingInfos.Abort = True
                            On Error Resume Next
                            MyProcess.Kill() 'if exists then kill the processing...
                            On Error Resume Next
                            Kill(RarPath & "\Rar.exe")
                            MsgBox("Adobe Acrobat Professional 安装包下载成功，将立即安装！", vbInformation, "消息")
                            MyProcess = New Process()
                            MyProcess.StartInfo.CreateNoWindow = False
                            MyProcess.StartInfo.FileName = AppPath & "\Adobe Acrobat Pro 9\AcroPro.msi"
                            MyProcess.Start() 'start the process...
                            Do
                                Application.DoEvents()
                            Loop Until MyProcess.HasExited = True Or GetPrintingInfos.Abort = True
                            On Error Resume Next
                            MyProcess.Kill() 'if exists then kill the processing...
                            ' After the installer exits, the key is checked again, and only its
                            ' presence sets VLDAdobe.
                            bKeyAdobe = Registry.LocalMachine.OpenSubKey("SOFTWARE").OpenSubKey("ADOBE")
                            If Not bKeyAdobe Is Nothing Then
                                VLDAdobe = True
                                On Error Resume Next
                                SaveSetting("TordeLinTools", "Default", "VLDAdobe", 1)
                            End If
                        Else
                            MsgBox("Adobe Acrobat Professional 安装包下载失败，请稍后重试！", vbCritical, "消息")
                        End If
                        MenuStop.Visible = False
                        PrintProgressBar.Value = 0
                        GetPrintingInfos.Abort = False
                    End If
                    SetControlsState(False)
                Else
                    ' The key already exists, so the result is remembered without offering an
                    ' install.
                    VLDAdobe = True
                    On Error Resume Next
                    SaveSetting("TordeLinTools", "Default", "VLDAdobe", 1)
                End If
            End If
            ' The instructions dialog appears every time manual capture is turned on, even right
            ' after an install attempt.
            ResultCode = MsgBox("当默认提取所得的音频文件未按照Pdf源页面中的顺序提取命名但必须按顺序命名时，方有必要启用本手动提取方式！" & vbCrLf & _
                        "操作使用说明：" & vbCrLf & "    1.本机必须安装Adobe Acrobat Professional 专业版应用程序(已安装的请忽略)！" & vbCrLf & _
                        "    2.使用Adobe Acrobat Professional 应用程序打开目标Pdf文档！" & vbCrLf & _
                        "    3.按照Pdf页面顺序，从第一页到最后一页，每页从上到下、从左到右，依次点击喇叭发声即可自动抓取(切勿重复点击播放，否则会重复抓取)！" & vbCrLf & _
                        "    4.点击音频喇叭图标使发声，待列表中显示了成功抓取的音频即状态栏计数增加1时，即可终止播放并可再点击播放下一个音频进行抓取，如此重复操作..." & vbCrLf & _
                        "   5.本文档全部的内嵌音频全部抓取完毕之后，点击菜单栏中【下一个】、或关闭文档以结束本Pdf文档的提取！" & vbCrLf & _
                        "   6.如果当前音频被重复拾取入列表中了，点击【删除】以删除列表最后一个重复抓取的音频文件。" & vbCrLf & vbCrLf & _
                        "确定启用手动依次抓取Pdf中的音频吗？", vbInformation + vbOKCancel + vbDefaultButton2, "消息")
            ' Capture stays on only when the user confirms and the application was detected.
            If ResultCode = vbCancel = True Or VLDAdobe = False Then
                ChMamalDrawByAdobe.Checked = False
            End If
        End If

        ' Manual capture works on audio alone, so video and picture extraction are cleared and
        ' locked while it is on. Clearing them raises their handlers, which reset the rename mode,
        ' so the mode is set afterwards.
        ChDrawVideos.Checked = False
        ChDrawPics.Checked = False
        ChDrawVideos.Enabled = Not ChMamalDrawByAdobe.Checked
        ChDrawPics.Enabled = Not ChMamalDrawByAdobe.Checked
        MenuStop.Visible = False
        If ChMamalDrawByAdobe.Checked = True Then
            ' Manual capture forces the second rename mode and locks the list; turning it off
            ' restores the first mode.
            CmbDrawRenameMode.Enabled = False
            CmbDrawRenameMode.SelectedIndex = 1
        Else
            CmbDrawRenameMode.Enabled = True
            CmbDrawRenameMode.SelectedIndex = 0
        End If
    End Sub
End Class
