' Runs the PDF merge command in one of three modes chosen in CmbPdfMergeMode. Mode 1 joins the
' files listed in PageGrid into one PDF, or into numbered PDFs of NMerge files each. Mode 2 makes
' one PDF from each subfolder of every main folder in the A list. Mode 3 joins the files at the
' same position in the A, B and optional C and D lists. Each run checks its inputs, estimates disk
' space, locks the form, merges with Aspose.Pdf documents and then reports. Image inputs are
' turned into a PDF file by ConvertImgToPdf and opened from there; GetPrintingInfos.Abort and
' IsValidated can each stop the work early.
Imports System.IO

Partial Public Class Form1

    Private Sub CmdPdfMerge_Click(sender As Object, e As EventArgs) Handles CmdPdfMerge.Click
        '合并PDF
        GetPrintingInfos.Abort = False
        ' Index 0 means no mode has been picked. The combo is moved to mode 1 and the handler
        ' returns, so the user has to click again.
        If CmbPdfMergeMode.SelectedIndex = 0 Then
            MsgBox("请先选择Pdf文档合并处理模式！", vbCritical, "消息")
            CmbPdfMergeMode.SelectedIndex = 1
            CmbPdfMergeMode.Focus()
            Exit Sub
        End If

        ' Mode 1 needs at least two grid rows, since row 0 becomes the base document and the
        ' others are appended to it.
        If PageGrid.Rows.Count < 2 And CmbPdfMergeMode.SelectedIndex = 1 Then
            MsgBox("请先添加待处理的Pdf文档入列表！", vbCritical, "消息")
            MenuFiles.Select()
            Exit Sub
        End If
        If CmbPdfMergeMode.SelectedIndex = 2 Then
            ' Val of the button's Tag is used as the number of entries in that list (the mode 3
            ' size loop compares positions against it), so 0 means the list is empty.
            If Val(CmdAPdf.Tag) = 0 Then
                MsgBox("请先添加待处理的主目录文件夹入A列表！", vbCritical, "消息")
                ' Opens the picker for the empty list and returns; the merge is not resumed after
                ' the picker closes.
                CmdAPdf_Click(sender, e)
                Exit Sub
            End If
        ElseIf CmbPdfMergeMode.SelectedIndex = 3 Then
            If Val(CmdAPdf.Tag) = 0 Then
                MsgBox("请先添加待配对合并的Pdf文件入A列表！", vbCritical, "消息")
                CmdAPdf_Click(sender, e)
                Exit Sub
            End If
            If Val(CmdBPdf.Tag) = 0 Then
                MsgBox("请先添加待配对合并的Pdf文件入B列表！", vbCritical, "消息")
                CmdBPdf_Click(sender, e)
                Exit Sub
            End If
            ' The C list is only required when its check box is on; the D list is not checked
            ' here.
            If ChCPdfList.Checked Then
                If Val(CmdCPdf.Tag) = 0 Then
                    MsgBox("请先添加待配对合并的Pdf文件入C列表！", vbCritical, "消息")
                    CmdCPdf_Click(sender, e)
                    Exit Sub
                End If
            End If
        End If
        ' Batch mode needs at least one full batch. For example, NMerge = 5 with 3 rows stops
        ' here.
        If CmbPdfMergeMode.SelectedIndex = 1 And ChMergeNAsOne.Checked And PageGrid.Rows.Count < NMerge.Value Then
            MsgBox("请至少先添加" & NMerge.Value & "个待合并的Pdf文档入列表！", vbCritical, "消息")
            MenuFiles.Select()
            Exit Sub
        End If

        Dim MergeFileSize As Long


        ' IsValidated is tested later in each mode's loop, where it cuts the work off at about
        ' half the items.
        VIPLogin(IsValidated, "您尚未会员登录，将只处理部分即提前终止处理。")
        Dim NewPdfName As String = ""  '合并后的新Pdf文件名
        Dim Path_Old As String
        Dim Indx As Long
        If CmbPdfMergeMode.SelectedIndex = 1 Then
            ' Dir$ with vbDirectory returns an empty string when the folder does not exist.
            If Dir$(TOutputDir.Text, vbDirectory) = "" Then
                MsgBox("请指定合并后的Pdf输出保存目录！", vbCritical, "消息")
                MenuSubOutputDir_Click(sender, e)
                ' The folder is checked again after the folder dialog, and the handler returns if
                ' it is still missing.
                If Dir$(TOutputDir.Text, vbDirectory) = "" Then Exit Sub
            End If
            ' The output name is fixed for the whole mode 1 run, unless batch mode later replaces
            ' it with numbered names.
            NewPdfName = TOutputDir.Text & "/" & TMergePdfName.Text & ".pdf"
            If Dir$(NewPdfName) <> "" Then
                ResultCode = MsgBox("合并后的Pdf文档保存目录已存在同名文件，是否覆盖？", vbYesNo + vbQuestion + vbCritical, "消息")
                If ResultCode = vbNo Then
                    TMergePdfName.SelectAll()
                    TMergePdfName.Focus()
                    Exit Sub
                End If
            End If
            ' The drive is taken from the first character of the output path.
            Dim di As New IO.DriveInfo(NewPdfName.Substring(0, 1))
            ' 104857600 bytes is 100 MiB kept in reserve. For example, 2 GiB free leaves
            ' 2147483648 − 104857600 = 2042626048 bytes for the estimate.
            Dim NewCapacity As Long = di.AvailableFreeSpace - 104857600   '预留100Mb空间
            ' The source sizes are summed as an estimate of the output size. The check runs inside
            ' the loop, so it stops at the first file that pushes the total over the limit.
            For Indx = 0 To PageGrid.Rows.Count - 1
                ' Grid columns in use are 3 for the folder, 1 for the base name, 2 for the
                ' extension, 4 for a cached page count and 8 for an error text.
                Path_Old = PageGrid.Rows(Indx).Cells(3).Value & "/" & PageGrid.Rows(Indx).Cells(1).Value & "." & PageGrid.Rows(Indx).Cells(2).Value
                Dim NewF As New IO.FileInfo(Path_Old)
                MergeFileSize += NewF.Length
                If MergeFileSize > NewCapacity Then
                    MsgBox("输出磁盘" & NewPdfName.Substring(0, 1) & "空间不足，请更换输出磁盘或释放磁盘空间或者减少待合并的列表Pdf文件数！", vbCritical, "消息")
                    Exit Sub
                End If
            Next
            ' Bytes are turned into GiB, but the result goes back into a Long and is rounded to a
            ' whole number. For example, 10.4 GiB becomes 10 and passes the check below, while
            ' 10.6 becomes 11 and fails.
            MergeFileSize = MergeFileSize / 1024 / 1024 / 1024.0
            ' The 10 GiB cap applies only to a single output; batch mode splits the output and
            ' skips this check.
            If MergeFileSize > 10 And Not ChMergeNAsOne.Checked Then
                MsgBox("待合并的Pdf文档数太多，超过了10G的最大上限容量限制，请减少待合并的列表Pdf文件数！", vbCritical, "消息")
                Exit Sub
            End If
        ElseIf CmbPdfMergeMode.SelectedIndex = 2 Then
            ' In mode 2 the space check is skipped when sources are deleted after merging.
            If Not ChDelAfterMergeOrConvert.Checked Then
                ' The late-bound FileSystemObject is used for GetFolder(...).Size, which gives the
                ' total size of everything under a main folder.
                Dim file_stream = CreateObject("Scripting.FileSystemObject")
                ' Both tables are keyed by drive letter. dict holds the running total that is
                ' added to, and dictse copies each new total for the second pass below.
                Dim dict = New Hashtable
                Dim dictse As New Dictionary(Of String, Long) '各个存储的容量累加值
                Dim btwx As Boolean
                For Idx As Integer = 0 To CmbAPdfList.Items.Count - 1
                    ' Each main folder is charged to the drive named by its first character.
                    Dim key As Char = CmbAPdfList.Items(Idx).Substring(0, 1)
                    Dim di As New IO.DriveInfo(key)
                    Dim NewCapacity As Long = di.AvailableFreeSpace - 104857600   '预留100Mb空间
                    Dim tempsize As Long = file_stream.GetFolder(CmbAPdfList.Items(Idx)).Size
                    ' A failed Add, meaning the drive letter is already a key, is the signal that
                    ' this drive was met before. Only then is the running total for the drive
                    ' added in, once; the first folder of a drive is stored with its own size.
                    On Error Resume Next  '第一种只判断每个盘能装本分区文件夹下所有文件夹之和
                    dict.Add(key, tempsize)
                    If Err.Number <> 0 Then
                        tempsize += dict(key)    '将同一盘符的容量累加
                        dict(key) = tempsize '更新当前盘符的累计容量
                    End If
                    On Error Resume Next  '第二种算出每个目录下所有文件夹的总容量数，只在单个目录容量不足时才处理
                    ' After the loop, dictse holds the total size of all main folders on each
                    ' drive.
                    dictse.Add(key, tempsize)
                    If Err.Number <> 0 Then
                        dictse(key) = tempsize '更新当前盘符的累计容量
                    End If
                    ' The running total for the drive is compared with that drive's free space.
                    ' For example, folders of 3 and 4 GiB on one drive with 6 GiB usable: the
                    ' first passes, and the second makes 7 GiB and raises the prompt.
                    If tempsize > NewCapacity Then
                        btwx = True
                        ResultCode = MsgBox(key & "盘空间不足，须释放磁盘空间或者开启【处理后删除源文件】模式。" & vbCrLf & "是——继续校验" & vbCrLf & "否——取消本次操作", vbYesNo + vbQuestion + vbCritical, "消息")
                        If ResultCode = vbNo Then Exit Sub
                    End If
                Next
                ' The second pass runs only if some drive came up short. It reads free space
                ' again, since the user may have cleared space while the first prompts were open.
                If btwx Then
                    For Each kvp In dictse
                        Dim di As New IO.DriveInfo(kvp.Key)
                        Dim NewCapacity As Long = di.AvailableFreeSpace - 104857600   '预留100Mb空间
                        If NewCapacity < kvp.Value Then   '需要处理的目录所在的磁盘的空间仍然不足
                            ' The shortfall is computed in MiB and stored in a Long, so the
                            ' message shows whole MiB. For example, 7 GiB needed with 6 GiB usable
                            ' shows 1024.
                            NewCapacity = Math.Round((kvp.Value - NewCapacity) / 1024 / 1024.0, 2)
                            ResultCode = MsgBox("检测到主目录所在的磁盘" & kvp.Key & "剩余空间不足，至少需要释放" & NewCapacity & "Mb方能正常处理完毕，或须开启【处理后删除源文件】模式。" & vbCrLf & "是——继续处理，忽略磁盘空间不足的情形，并开启【处理后删除源文件】模式" & vbCrLf & "否——继续处理，忽略磁盘空间不足的情形", vbYesNoCancel + vbCritical + vbQuestion, "消息")
                            ' Cancel aborts; Yes turns on deleting the sources; No goes on regardless.
                            If ResultCode = vbCancel Then Exit Sub
                            If ResultCode = vbYes Then ChDelAfterMergeOrConvert.Checked = True
                        End If
                    Next
                End If
            End If
        ElseIf CmbPdfMergeMode.SelectedIndex = 3 Then
            ' Unlike mode 1, mode 3 returns right after the folder dialog even if a folder was
            ' chosen.
            If Dir$(TOutputDir.Text, vbDirectory) = "" Then
                MsgBox("请指定合并后的Pdf输出保存目录！", vbCritical, "消息")
                MenuSubOutputDir_Click(sender, e)
                Exit Sub
            End If
            Dim di As New IO.DriveInfo(TOutputDir.Text.Substring(0, 1))
            Dim NewCapacity As Long = di.AvailableFreeSpace - 104857600   '预留100Mb空间
            Dim tt As Long
            ' Adds up the sizes of the paired files position by position. The loop ends when a
            ' list has no item at that position, or when the Tag counts are reached.
            While 1 = 1
                ' Each On Error statement also resets Err, which is why it is repeated before
                ' every step. The following Err.Number test then sees only that step's failure,
                ' such as an index past the end of a list.
                On Error Resume Next
                Dim NewF As New IO.FileInfo(CmbAPdfList.Items(tt))
                If Err.Number <> 0 Then
                    Exit While
                End If
                MergeFileSize += NewF.Length
                On Error Resume Next
                NewF = New IO.FileInfo(CmbBPdfList.Items(tt))
                If Err.Number <> 0 Then
                    Exit While
                End If
                MergeFileSize += NewF.Length
                If ChCPdfList.Checked Then
                    On Error Resume Next
                    NewF = New IO.FileInfo(CmbCPdfList.Items(tt))
                    If Err.Number <> 0 Then
                        Exit While
                    End If
                    MergeFileSize += NewF.Length
                End If
                tt += 1
                ' Tags are compared as counts. The loop stops once the position reaches the count
                ' of A, of B, or of C when C is in use.
                If tt >= CmdAPdf.Tag Or tt >= CmdBPdf.Tag Or (ChCPdfList.Checked And tt >= CmdCPdf.Tag) Then
                    Exit While
                End If
            End While
            ' A single prompt covers the whole mode 3 run; Yes goes on despite the shortfall.
            If MergeFileSize > NewCapacity Then
                ResultCode = MsgBox(TOutputDir.Text.Substring(0, 1) & "盘空间不足，须释放磁盘空间后方能全部正常处理完毕。" & vbCrLf & "是——忽略" & vbCrLf & "否——取消本次操作", vbYesNo + vbQuestion + vbCritical, "消息")
                If ResultCode = vbNo Then Exit Sub
            End If
        End If

        ' The controls are locked for the merge and unlocked again at the end of the handler.
        SetControlsState(True)
        Grp1.Enabled = False

        ' LastL is the source bytes read since the last intermediate save, and NewPageC counts
        ' pages or images. LastRc numbers the batch outputs and OldHPC counts the files in the
        ' current batch. FabNum and FileNum fill Pics, and NumPDF counts the mode 2 outputs.
        Dim F As String, PageCount As Integer, LastL As Long, NewPageC As Long
        Dim Tmp1 As String, LastRc As Integer
        Dim NewDoc As Aspose.Pdf.Document, SubDoc As Aspose.Pdf.Document  '新形式
        Dim tmpConvertImg As String, PicUpper As Integer
        Dim Pics() As String, FabNum As Integer, FileNum As Long, NumPDF As Long
        Dim OldHPC As Integer = 0

        If CmbPdfMergeMode.SelectedIndex = 1 Then
            ' Row 0 is opened first as NewDoc, the document the other rows are appended to.
            F = PageGrid.Rows(0).Cells(3).Value & "/" & PageGrid.Rows(0).Cells(1).Value & "." & PageGrid.Rows(0).Cells(2).Value
            LastL = FileLen(F)
            PageCount = 0
            ' In picture mode every row is one image and is counted as one page.
            If ChPdfMergeFromPics.Checked Then
                PageGrid.Rows(0).Cells(4).Value = 1
                ' With ChEachPicToPdf on, each image's PDF is kept: next to the image, under the
                ' output folder with the source path mirrored, or flat in the output folder.
                ' Otherwise the shared AppPath/Tmp.pdf is overwritten for each image.
                If ChEachPicToPdf.Checked Then
                    If ChSaveInsitu.Checked Then
                        tmpConvertImg = PageGrid.Rows(0).Cells(3).Value & "/" & PageGrid.Rows(0).Cells(1).Value & ".pdf"
                    Else
                        If ChKeepDir.Checked Then
                            ' Mid from the third character drops the drive letter and colon. For
                            ' example, D:/scans/2 becomes /scans/2, which is placed under the
                            ' output folder.
                            tmpConvertImg = TOutputDir.Text & "/" & Mid(PageGrid.Rows(0).Cells(3).Value, 3) & "/" & PageGrid.Rows(0).Cells(1).Value & ".pdf"
                            If Dir$(TOutputDir.Text & "/" & Mid(PageGrid.Rows(0).Cells(3).Value, 3), vbDirectory) = "" Then
                                On Error Resume Next
                                Directory.CreateDirectory(TOutputDir.Text & "/" & Mid(PageGrid.Rows(0).Cells(3).Value, 3))
                            End If
                        Else
                            tmpConvertImg = TOutputDir.Text & "/" & PageGrid.Rows(0).Cells(1).Value & ".pdf"
                        End If
                    End If
                Else
                    tmpConvertImg = AppPath & "/Tmp.pdf"
                End If
                ConvertImgToPdf(F, tmpConvertImg)
                NewDoc = New Aspose.Pdf.Document(tmpConvertImg)
            ElseIf ChPdfImage.Checked Then
                ' With ChPdfImage on, the list can mix images and PDFs; only files whose extension
                ' is not pdf are converted first.
                If PageGrid.Rows(0).Cells(2).Value.ToString.ToLower <> "pdf" Then
                    ConvertImgToPdf(F, AppPath & "/Tmp.pdf")
                    NewDoc = New Aspose.Pdf.Document(AppPath & "/Tmp.pdf")
                Else
                    NewDoc = New Aspose.Pdf.Document(F)
                End If
            Else
                NewDoc = New Aspose.Pdf.Document(F)
            End If
            ' Cell 4 caches the page count. A value of 0 means the count is not known yet, so it
            ' is read from the document and written back.
            PageCount = PageGrid.Rows(0).Cells(4).Value
            If PageCount = 0 Then
                PageCount = NewDoc.Pages.Count
                PageGrid.Rows(0).Cells(4).Value = PageCount
            End If
            NewPageC = PageCount  '第0页
            ' When deleting is on, the first source is removed once it has been opened.
            If ChDelAfterMergeOrConvert.Checked Then
                On Error Resume Next
                Kill(F)
            End If

            OldHPC = 0
            ' In batch mode the row 0 document is discarded and an empty document is started. The
            ' loop below then begins at row 0, so the first file is added like all the others.
            If ChMergeNAsOne.Checked Then
                NewDoc.Dispose()
                NewDoc = Nothing
                NewDoc = New Aspose.Pdf.Document
            End If
            ' Batch mode starts at row 0; otherwise row 0 is already the base document and the
            ' loop starts at row 1.
            For Indx = If(ChMergeNAsOne.Checked, 0, 1) To PageGrid.Rows.Count - 1
                ' Progress is the share of rows reached. For example, row index 4 of 10 rows gives
                ' 50.
                PrintProgressBar.Value = (Indx + 1) / PageGrid.Rows.Count * 100
                On Error Resume Next
                ' At row index 0 there is no previous row; the active On Error Resume Next lets
                ' that failure pass.
                PageGrid.Rows(Indx - 1).Selected = False
                PageGrid.Rows(Indx).Selected = True
                PageGrid.FirstDisplayedScrollingRowIndex = Indx
                F = PageGrid.Rows(Indx).Cells(3).Value & "/" & PageGrid.Rows(Indx).Cells(1).Value & "." & PageGrid.Rows(Indx).Cells(2).Value   'F坐标是第NIndx个
                ' Adds this source's size to the running total that triggers a save every 100 MiB.
                LastL += FileLen(F)
                If ChPdfMergeFromPics.Checked Then
                    PageGrid.Rows(Indx).Cells(4).Value = 1
                    PageCount = 1  '第NIndx页
                    If ChEachPicToPdf.Checked Then
                        If ChSaveInsitu.Checked Then
                            tmpConvertImg = PageGrid.Rows(Indx).Cells(3).Value & "/" & PageGrid.Rows(Indx).Cells(1).Value & ".pdf"
                        Else
                            If ChKeepDir.Checked Then
                                tmpConvertImg = TOutputDir.Text & "/" & Mid(PageGrid.Rows(Indx).Cells(3).Value, 3) & "/" & PageGrid.Rows(Indx).Cells(1).Value & ".pdf"
                                If Dir$(TOutputDir.Text & "/" & Mid(PageGrid.Rows(Indx).Cells(3).Value, 3), vbDirectory) = "" Then
                                    On Error Resume Next
                                    Directory.CreateDirectory(TOutputDir.Text & "/" & Mid(PageGrid.Rows(Indx).Cells(3).Value, 3))
                                End If
                            Else
                                tmpConvertImg = TOutputDir.Text & "/" & PageGrid.Rows(Indx).Cells(1).Value & ".pdf"
                            End If
                        End If
                    Else
                        tmpConvertImg = AppPath & "/Tmp.pdf"
                    End If
                    ConvertImgToPdf(F, tmpConvertImg)
                    SubDoc = New Aspose.Pdf.Document(tmpConvertImg)
                Else
                    If ChPdfImage.Checked Then
                        If PageGrid.Rows(Indx).Cells(2).Value.ToString.ToLower <> "pdf" Then
                            ConvertImgToPdf(F, AppPath & "/Tmp.pdf")
                            SubDoc = New Aspose.Pdf.Document(AppPath & "/Tmp.pdf")
                        Else
                            ' Err is cleared so that an earlier ignored error is not taken as a
                            ' failure of this open.
                            Err.Clear()
                            SubDoc = New Aspose.Pdf.Document(F)
                            If Err.Number <> 0 Then PageGrid.Rows(Indx).Cells(8).Value = Err.Description : GoTo MergeRowDone
                            ' Decrypt is called on each opened PDF before its pages are copied.
                            SubDoc.Decrypt()
                        End If
                    Else
                        ' A PDF that does not open is neither merged nor deleted, its status cell
                        ' saying why.
                        Err.Clear()
                        SubDoc = New Aspose.Pdf.Document(F)
                        If Err.Number <> 0 Then PageGrid.Rows(Indx).Cells(8).Value = Err.Description : GoTo MergeRowDone
                        SubDoc.Decrypt()
                    End If
                    PageCount = 0
                    ' Uses the cached count from cell 4 and reads the document only when that
                    ' count is 0.
                    PageCount = PageGrid.Rows(Indx).Cells(4).Value
                    If PageCount = 0 Then
                        PageCount = SubDoc.Pages.Count
                        PageGrid.Rows(Indx).Cells(4).Value = PageCount
                    End If
                End If

                NewPageC += PageCount   '第NIndx页
                If ChMergeNAsOne.Checked Then
                    If NewDoc Is Nothing Then NewDoc = New Aspose.Pdf.Document
                    ' Pages.Add with a page collection appends all of SubDoc's pages to the end of
                    ' NewDoc.
                    NewDoc.Pages.Add(SubDoc.Pages)
                    OldHPC += 1
                Else
                    ' Not binds tighter than And, and And tighter than Or, so this reads (Not
                    ' Each) Or (ToPdfAndMerge And Each). Pages are appended unless per-image PDFs
                    ' are kept without merging.
                    If Not ChEachPicToPdf.Checked Or ChToPdfAndMerge.Checked And ChEachPicToPdf.Checked Then
                        NewDoc.Pages.Add(SubDoc.Pages)
                    End If
                End If
                If ChDelAfterMergeOrConvert.Checked Then
                    On Error Resume Next
                    Kill(F)
                End If
                If ChMergeNAsOne.Checked Then '每合并NMerge个文件保存一次，文件名为***-序号，余下的在循环后保存
                    ' With NMerge = 3, the 3rd file saves name-1 and the 6th saves name-2. A 7th
                    ' file leaves one document that is saved as name-3 after the loop.
                    If OldHPC Mod NMerge.Value = 0 Then
                        LastRc += 1
                        NewPdfName = TOutputDir.Text & "/" & TMergePdfName.Text & "-" & LastRc & ".pdf"
                        Do
                            On Error Resume Next
                            NewDoc.Save(NewPdfName)
                            ' Error 61 is the runtime's disk-full error. The flags add up to 1+4 =
                            ' 5, the Retry/Cancel buttons, with the 16+32 = 48 icon. Only Cancel
                            ' leaves; any other answer tries the save again.
                            If Err.Number = 61 Then
                                ResultCode = MsgBox(NewPdfName.Substring(0, 1) & "盘空间不足，请释放磁盘空间后重试保存！", vbOKCancel + vbYesNo + vbCritical + vbQuestion, "消息")
                                If ResultCode = vbCancel Then GoTo MergeSaveEnd
                            Else
                                Exit Do
                            End If
                        Loop While Err.Number = 61
                        ' After a batch is saved, NewDoc is set to Nothing so that the next row
                        ' starts a new document.
                        NewDoc.Dispose()
                        NewDoc = Nothing
                        OldHPC = 0
                    End If
                Else '三种情形：1，单图转单Pdf;2,扫描合并多个图片为1个Pdf文档;3，多个Pdf文件合并为1个新Pdf文档
                    ' Once 100 MiB of sources have been read since the last save, the partial
                    ' result is written to the final name and LastL restarts at 0. The final save
                    ' after the loop overwrites that file.
                    If LastL / 1024 / 1024 >= 100 And (Not ChEachPicToPdf.Checked Or ChToPdfAndMerge.Checked And ChEachPicToPdf.Checked) Then '源文件累计超过100M了，先保存一次
                        LastL = 0
                        Do
                            On Error Resume Next
                            NewDoc.Save(NewPdfName)
                            If Err.Number = 61 Then
                                ResultCode = MsgBox(NewPdfName.Substring(0, 1) & "盘空间不足，请释放磁盘空间后重试保存！", vbOKCancel + vbYesNo + vbCritical + vbQuestion, "消息")
                                If ResultCode = vbCancel Then GoTo MergeSaveEnd
                            Else
                                Exit Do
                            End If
                        Loop While Err.Number = 61
                    End If
                End If
MergeRowDone:
                Application.DoEvents()
                ' Without validation the loop ends after row index Count \ 2 + 1. For example, 10
                ' rows stop after index 6.
                If Not IsValidated And Indx >= PageGrid.Rows.Count \ 2 + 1 Then GoTo MergeLoopExit
                If GetPrintingInfos.Abort Then GoTo MergeLoopExit
            Next
            ' A loop that runs to the end leaves Indx one past the last row, so it is moved back;
            ' the GoTo exits jump past this step. The report below shows Indx as the file count.
            Indx = Indx - 1
MergeLoopExit:
            '1，单图转单Pdf=F直接保存;2,扫描合并多个图片为1个Pdf文档=下面保存
            If ChMergeNAsOne.Checked Then
                ' NewDoc is Nothing when the last batch was exactly full and has already been
                ' saved.
                If NewDoc IsNot Nothing Then '只有NewDoc不为空，才需要保存最后一次的Pdf
                    '满NMerge个的已在上面保存，剩余不足NMerge个的在这里保存
                    LastRc += 1
                    NewPdfName = TOutputDir.Text & "/" & TMergePdfName.Text & "-" & LastRc & ".pdf"
                    Do
                        On Error Resume Next
                        NewDoc.Save(NewPdfName)
                        If Err.Number = 61 Then
                            ResultCode = MsgBox(NewPdfName.Substring(0, 1) & "盘空间不足，请释放磁盘空间后重试保存！", vbOKCancel + vbYesNo + vbCritical + vbQuestion, "消息")
                            If ResultCode = vbCancel Then GoTo MergeSaveEnd
                        Else
                            Exit Do
                        End If
                    Loop While Err.Number = 61
                    NewDoc.Dispose()
                    NewDoc = Nothing
                End If
            ElseIf Not ChEachPicToPdf.Checked Or ChToPdfAndMerge.Checked And ChEachPicToPdf.Checked Then
                Do
                    On Error Resume Next
                    NewDoc.Save(NewPdfName)
                    If Err.Number = 61 Then
                        ResultCode = MsgBox(NewPdfName.Substring(0, 1) & "盘空间不足，请释放磁盘空间后重试保存！", vbOKCancel + vbYesNo + vbCritical + vbQuestion, "消息")
                        ' Here Cancel only leaves the retry loop, and the handler goes on to the
                        ' report.
                        If ResultCode = vbCancel Then Exit Do
                    Else
                        Exit Do
                    End If
                Loop While Err.Number = 61
            End If
MergeSaveEnd:
        ElseIf CmbPdfMergeMode.SelectedIndex = 2 Then
            For Indx = 0 To CmbAPdfList.Items.Count - 1
                If GetPrintingInfos.Abort Then Exit For
                Dim dirs() As String
                ' Subfolders are sorted by ordinal, case-insensitive name. Each subfolder produces
                ' one output PDF.
                dirs = IO.Directory.GetDirectories(CmbAPdfList.Items(Indx)).OrderBy(Function(n) n, StringComparer.OrdinalIgnoreCase).ToArray()
                ' GetUpperBound is −1 for a main folder with no subfolders, so the inner loop does
                ' not run.
                Dim SubDirCounts As Integer = dirs.GetUpperBound(0)
                For SubIdx As Integer = 0 To SubDirCounts
                    If GetPrintingInfos.Abort Then Exit For
                    FabNum = 0
                    FileNum = 0
                    ' Images are gathered by type in the order jpg, jpeg, png, gif, tif, with each
                    ' type sorted on its own. The page order is therefore by type first and by
                    ' name second.
                    If ChPdfMergeFromPics.Checked Then
                        Dim fil0 = IO.Directory.GetFiles(dirs(SubIdx), "*.jpg").OrderBy(Function(n) n, StringComparer.OrdinalIgnoreCase).ToArray()
                        Dim fil1 = IO.Directory.GetFiles(dirs(SubIdx), "*.jpeg").OrderBy(Function(n) n, StringComparer.OrdinalIgnoreCase).ToArray()
                        Dim fil2 = IO.Directory.GetFiles(dirs(SubIdx), "*.png").OrderBy(Function(n) n, StringComparer.OrdinalIgnoreCase).ToArray()
                        Dim fil3 = IO.Directory.GetFiles(dirs(SubIdx), "*.gif").OrderBy(Function(n) n, StringComparer.OrdinalIgnoreCase).ToArray()
                        Dim fil4 = IO.Directory.GetFiles(dirs(SubIdx), "*.tif").OrderBy(Function(n) n, StringComparer.OrdinalIgnoreCase).ToArray()
                        For Each filen In fil0
                            ReDim Preserve Pics(FabNum)
                            Pics(FabNum) = filen
                            FabNum += 1
                        Next
                        For Each filen In fil1
                            ReDim Preserve Pics(FabNum)
                            Pics(FabNum) = filen
                            FabNum += 1
                        Next
                        For Each filen In fil2
                            ReDim Preserve Pics(FabNum)
                            Pics(FabNum) = filen
                            FabNum += 1
                        Next
                        For Each filen In fil3
                            ReDim Preserve Pics(FabNum)
                            Pics(FabNum) = filen
                            FabNum += 1
                        Next
                        For Each filen In fil4
                            ReDim Preserve Pics(FabNum)
                            Pics(FabNum) = filen
                            FabNum += 1
                        Next
                    Else
                        If ChPdfImage.Checked Then
                            ' With ChPdfImage on, every file in the subfolder is listed and
                            ' filtered by extension, keeping the sorted order.
                            Dim Dirs2 = IO.Directory.GetFiles(dirs(SubIdx)).OrderBy(Function(n) n, StringComparer.OrdinalIgnoreCase).ToArray()
                            For Each filen In Dirs2
                                Tmp1 = System.IO.Path.GetExtension(filen).ToLower
                                ' The extension is looked up inside the joined pattern string.
                                ' ".tif" also matches inside ".tiff"; a file with no extension is
                                ' left out.
                                If Tmp1 <> "" AndAlso "*.jpg;*.jpeg;*.pdf;*.bmp;*.png;*.gif;*.tif;*.tiff".Contains(Tmp1) Then
                                    ReDim Preserve Pics(FileNum)
                                    Pics(FileNum) = filen
                                    FileNum += 1
                                End If
                            Next
                        Else
                            ' In plain mode only the subfolder's PDFs are used, sorted by name.
                            Pics = IO.Directory.GetFiles(dirs(SubIdx), "*.pdf").OrderBy(Function(n) n, StringComparer.OrdinalIgnoreCase).ToArray()
                        End If
                    End If
                    PicUpper = Pics.GetUpperBound(0)
                    ' Pics(0) becomes the base document, and its size starts the 100 MiB counter.
                    LastL = FileLen(Pics(0))
                    ' Rename rule 1 names the output after the subfolder, as a sibling file; for
                    ' example, D:/in/a gives D:/in/a.pdf. Rule 2 uses the first file's name in the
                    ' main folder. Rule 3 uses TMergePdfName.
                    If CmbPdfRenameRule.SelectedIndex = 1 Then
                        NewPdfName = dirs(SubIdx) & ".pdf"
                    ElseIf CmbPdfRenameRule.SelectedIndex = 2 Then
                        If ChPdfMergeFromPics.Checked Then
                            NewPdfName = CmbAPdfList.Items(Indx) & "/" & System.IO.Path.GetFileNameWithoutExtension(Pics(0)) & ".pdf"
                        Else
                            NewPdfName = CmbAPdfList.Items(Indx) & "/" & System.IO.Path.GetFileName(Pics(0))
                        End If
                        If Dir$(NewPdfName) <> "" Then
                            ' If the rule 2 name is taken, the part of the subfolder path after
                            ' the last "/" is added in parentheses. For example, D:/in/x.pdf from
                            ' subfolder D:/in/a becomes D:/in/x(a).pdf.
                            Pos = InStrRev(dirs(SubIdx), "/")  '子目录最后一个/符号之后的部分
                            NewPdfName = System.IO.Path.GetDirectoryName(NewPdfName) & "/" & System.IO.Path.GetFileNameWithoutExtension(NewPdfName) & "(" & Mid(dirs(SubIdx), Pos + 1) & ").pdf"
                        End If
                    ElseIf CmbPdfRenameRule.SelectedIndex = 3 Then
                        If ChSaveInsitu.Checked Then
                            NewPdfName = dirs(SubIdx) & "/" & TMergePdfName.Text & ".pdf"
                        Else
                            ' Outside the subfolder the outputs are numbered from 1. For example,
                            ' the third subfolder gives name-3.pdf.
                            NewPdfName = CmbAPdfList.Items(Indx) & "/" & TMergePdfName.Text & "-" & SubIdx + 1 & ".pdf"
                        End If
                    End If

                    If ChPdfMergeFromPics.Checked Then
                        If ChEachPicToPdf.Checked Then
                            ' A kept per-image PDF is written next to its image, with the same
                            ' base name.
                            tmpConvertImg = System.IO.Path.GetDirectoryName(Pics(0)) & "/" & System.IO.Path.GetFileNameWithoutExtension(Pics(0)) & ".pdf"
                        Else
                            tmpConvertImg = AppPath & "/Tmp.pdf"
                        End If
                        ConvertImgToPdf(Pics(0), tmpConvertImg)
                        NewDoc = New Aspose.Pdf.Document(tmpConvertImg)
                        If ChDelAfterMergeOrConvert.Checked Then
                            On Error Resume Next
                            Kill(Pics(0))
                        End If
                    Else
                        If ChPdfImage.Checked Then
                            Tmp1 = System.IO.Path.GetExtension(Pics(0)).ToLower
                            If Not Tmp1.Contains("pdf") Then
                                ConvertImgToPdf(Pics(0), AppPath & "/Tmp.pdf")
                                NewDoc = New Aspose.Pdf.Document(AppPath & "/Tmp.pdf")
                            Else
                                NewDoc = New Aspose.Pdf.Document(Pics(0))
                                NewDoc.Decrypt()
                            End If
                            If ChDelAfterMergeOrConvert.Checked Then
                                On Error Resume Next
                                Kill(Pics(0))
                            End If
                        Else
                            NewDoc = New Aspose.Pdf.Document(Pics(0))
                            NewDoc.Decrypt()
                            If ChDelAfterMergeOrConvert.Checked Then
                                On Error Resume Next
                                Kill(Pics(0))
                            End If
                        End If
                    End If
                    ' The remaining files are appended in order; PicUpper is the last index in
                    ' Pics.
                    For SubIndx As Integer = 1 To PicUpper
                        ' Progress is measured within the current subfolder. For example, file 5
                        ' of upper bound 10 gives 50.
                        PrintProgressBar.Value = SubIndx / PicUpper * 100
                        If GetPrintingInfos.Abort Then Exit For
                        If ChPdfMergeFromPics.Checked Then
                            NewPageC += 1
                            If ChEachPicToPdf.Checked Then
                                tmpConvertImg = System.IO.Path.GetDirectoryName(Pics(SubIndx)) & "/" & System.IO.Path.GetFileNameWithoutExtension(Pics(SubIndx)) & ".pdf"
                            Else
                                tmpConvertImg = AppPath & "/Tmp.pdf"
                            End If
                            ConvertImgToPdf(Pics(SubIndx), tmpConvertImg)
                            SubDoc = New Aspose.Pdf.Document(tmpConvertImg)
                        Else
                            If ChPdfImage.Checked Then
                                Dim hj As String = System.IO.Path.GetExtension(Pics(SubIndx)).ToLower
                                If Not hj.Contains("pdf") Then
                                    ConvertImgToPdf(Pics(SubIndx), AppPath & "/Tmp.pdf")
                                    SubDoc = New Aspose.Pdf.Document(AppPath & "/Tmp.pdf")
                                Else
                                    SubDoc = New Aspose.Pdf.Document(Pics(SubIndx))
                                    SubDoc.Decrypt()
                                End If
                                If ChDelAfterMergeOrConvert.Checked Then
                                    On Error Resume Next
                                    Kill(Pics(0))
                                End If
                            Else
                                SubDoc = New Aspose.Pdf.Document(Pics(SubIndx))
                                SubDoc.Decrypt()
                            End If
                        End If
                        ' Reads the source size before the optional delete below.
                        LastL += FileLen(Pics(SubIndx))
                        If ChDelAfterMergeOrConvert.Checked Then
                            On Error Resume Next
                            Kill(Pics(SubIndx))
                        End If
                        If Not ChEachPicToPdf.Checked Or ChToPdfAndMerge.Checked And ChEachPicToPdf.Checked Then
                            NewDoc.Pages.Add(SubDoc.Pages)
                        End If
                        ' The same 100 MiB rule as in mode 1 applies: the partial document is
                        ' saved to NewPdfName and the counter restarts.
                        If LastL / 1024 / 1024 >= 100 And (Not ChEachPicToPdf.Checked Or ChToPdfAndMerge.Checked And ChEachPicToPdf.Checked) Then   '文件累加超过100M就保存一次
                            LastL = 0
                            Do
                                On Error Resume Next
                                NewDoc.Save(NewPdfName)
                                If Err.Number = 61 Then
                                    ResultCode = MsgBox(NewPdfName.Substring(0, 1) & "盘空间不足，请释放磁盘空间后重试保存！", vbOKCancel + vbYesNo + vbCritical + vbQuestion, "消息")
                                    ' Cancel skips the rest of this main folder's subfolders.
                                    If ResultCode = vbCancel Then GoTo NextMainDir
                                Else
                                    Exit Do
                                End If
                            Loop While Err.Number = 61
                        End If
                        Application.DoEvents()
                        ' Without validation a subfolder stops at half its files. For example,
                        ' PicUpper 9 stops after index 5, since 5 ≥ 4.5.
                        If SubIndx >= PicUpper / 2 And Not IsValidated Then Exit For
                    Next
                    ' Each subfolder that produces a merged document adds one to NumPDF, and that
                    ' document is saved under NewPdfName.
                    If Not ChEachPicToPdf.Checked Or ChToPdfAndMerge.Checked And ChEachPicToPdf.Checked Then
                        NumPDF += 1
                        Do
                            On Error Resume Next
                            NewDoc.Save(NewPdfName)
                            If Err.Number = 61 Then
                                ResultCode = MsgBox(NewPdfName.Substring(0, 1) & "盘空间不足，请释放磁盘空间后重试保存！", vbOKCancel + vbYesNo + vbCritical + vbQuestion, "消息")
                                ' Cancel here leaves the subfolder loop for this main folder.
                                If ResultCode = vbCancel Then Exit For
                            Else
                                Exit Do
                            End If
                        Loop While Err.Number = 61
                    End If
                    If SubIdx >= SubDirCounts / 2 And Not IsValidated Then Exit For
                Next
NextMainDir:
                If Indx >= CmbAPdfList.Items.Count / 2 And Not IsValidated Then Exit For
            Next
        ElseIf CmbPdfMergeMode.SelectedIndex = 3 Then
            ' AA is the shortest length among the lists in use. D counts only when C is also on,
            ' so positions past the shortest list are not paired.
            Dim AA As Integer = CmbAPdfList.Items.Count
            If AA > CmbBPdfList.Items.Count Then AA = CmbBPdfList.Items.Count
            Dim MixF As String = ""
            If ChCPdfList.Checked Then
                If AA > CmbCPdfList.Items.Count Then AA = CmbCPdfList.Items.Count
                If ChDPdfList.Checked Then
                    If AA > CmbDPdfList.Items.Count Then AA = CmbDPdfList.Items.Count
                End If
            End If
            Indx = 0
            Do
                ' Each list item is turned into a PDF path first: always in picture mode, or when
                ' its extension is not pdf under ChPdfImage.
                MixF = CmbAPdfList.Items(Indx)
                If ChPdfMergeFromPics.Checked Then
                    ConvertImgToPdf(MixF, AppPath & "/Tmp.pdf")
                    MixF = AppPath & "/Tmp.pdf"
                Else
                    If ChPdfImage.Checked Then
                        Tmp1 = System.IO.Path.GetExtension(MixF).ToLower
                        If Not Tmp1.Contains("pdf") Then
                            ConvertImgToPdf(MixF, AppPath & "/Tmp.pdf")
                            MixF = AppPath & "/Tmp.pdf"
                        End If
                    End If
                End If
                On Error Resume Next
                NewDoc = New Aspose.Pdf.Document(MixF)
                NewDoc.Decrypt()
                ' A nonzero Err.Number converts to True. A file that fails to open ends the whole
                ' pairing run rather than skipping the pair.
                If Err.Number Then
                    Exit Do
                End If
                ' The output name joins the base names with "_". For example, a.pdf, b.jpg and
                ' c.pdf give a_b_c.pdf in the output folder.
                NewPdfName = System.IO.Path.GetFileNameWithoutExtension(CmbAPdfList.Items(Indx))

                MixF = CmbBPdfList.Items(Indx)
                If ChPdfMergeFromPics.Checked Then
                    ConvertImgToPdf(MixF, AppPath & "/Tmp.pdf")
                    MixF = AppPath & "/Tmp.pdf"
                Else
                    If ChPdfImage.Checked Then
                        Tmp1 = System.IO.Path.GetExtension(MixF).ToLower
                        If Not Tmp1.Contains("pdf") Then
                            ConvertImgToPdf(MixF, AppPath & "/Tmp.pdf")
                            MixF = AppPath & "/Tmp.pdf"
                        End If
                    End If
                End If
                On Error Resume Next
                SubDoc = New Aspose.Pdf.Document(MixF)
                SubDoc.Decrypt()
                If Err.Number Then
                    Exit Do
                End If
                NewPdfName &= "_" & System.IO.Path.GetFileNameWithoutExtension(CmbBPdfList.Items(Indx))
                ' B's pages follow A's, then C's and D's when they are on.
                NewDoc.Pages.Add(SubDoc.Pages)

                If ChCPdfList.Checked Then
                    MixF = CmbCPdfList.Items(Indx)
                    If ChPdfMergeFromPics.Checked Then
                        ConvertImgToPdf(MixF, AppPath & "/Tmp.pdf")
                        MixF = AppPath & "/Tmp.pdf"
                    Else
                        If ChPdfImage.Checked Then
                            Tmp1 = System.IO.Path.GetExtension(MixF).ToLower
                            If Not Tmp1.Contains("pdf") Then
                                ConvertImgToPdf(MixF, AppPath & "/Tmp.pdf")
                                MixF = AppPath & "/Tmp.pdf"
                            End If
                        End If
                    End If
                    On Error Resume Next
                    SubDoc = New Aspose.Pdf.Document(MixF)
                    If Err.Number Then
                        Exit Do
                    End If
                    NewPdfName &= "_" & System.IO.Path.GetFileNameWithoutExtension(CmbCPdfList.Items(Indx))
                    NewDoc.Pages.Add(SubDoc.Pages)
                    If ChDPdfList.Checked Then
                        MixF = CmbDPdfList.Items(Indx)
                        If ChPdfMergeFromPics.Checked Then
                            ConvertImgToPdf(MixF, AppPath & "/Tmp.pdf")
                            MixF = AppPath & "/Tmp.pdf"
                        Else
                            If ChPdfImage.Checked Then
                                Tmp1 = System.IO.Path.GetExtension(MixF).ToLower
                                If Not Tmp1.Contains("pdf") Then
                                    ConvertImgToPdf(MixF, AppPath & "/Tmp.pdf")
                                    MixF = AppPath & "/Tmp.pdf"
                                End If
                            End If
                        End If
                        On Error Resume Next
                        SubDoc = New Aspose.Pdf.Document(MixF)
                        If Err.Number Then
                            Exit Do
                        End If
                        NewPdfName &= "_" & System.IO.Path.GetFileNameWithoutExtension(CmbDPdfList.Items(Indx))
                        NewDoc.Pages.Add(SubDoc.Pages)
                    End If
                End If
                NewPdfName = TOutputDir.Text & "/" & NewPdfName & ".pdf"
                Do
                    On Error Resume Next
                    NewDoc.Save(NewPdfName)
                    If Err.Number = 61 Then
                        ResultCode = MsgBox(NewPdfName.Substring(0, 1) & "盘空间不足，请释放磁盘空间后重试保存！", vbOKCancel + vbYesNo + vbCritical + vbQuestion, "消息")
                        If ResultCode = vbCancel Then GoTo PairMergeEnd
                    Else
                        Exit Do
                    End If
                Loop While Not GetPrintingInfos.Abort And Err.Number = 61
                ' Without validation, pairing stops after position 5, that is, after six outputs.
                If Indx >= 5 And Not IsValidated Then Exit Do
                ' Progress is the share of AA reached. For example, position 3 of 12 gives 25.
                PrintProgressBar.Value = (100 * Indx / AA)
                Application.DoEvents()
                Indx += 1
            Loop While Not GetPrintingInfos.Abort And Indx < AA
PairMergeEnd:
        End If

        If CmbPdfMergeMode.SelectedIndex = 1 Then
            ' Indx serves as the number of merged files, and NewPageC as the page total.
            ResultCode = MsgBox("Pdf文件合并完毕，共合并" & Indx & "共文件，合并的新文件共有" & NewPageC & "页！" & vbCrLf & "要打开输出目录吗？", vbYesNo + vbInformation, "消息")
            ' The /select switch opens the output folder with the new file highlighted.
            If ResultCode = vbYes Then Shell("explorer.exe /select," & NewPdfName, AppWinStyle.NormalFocus)
            PageGrid.Rows(PageGrid.Rows.Count - 1).Selected = False
            PageGrid.Rows(0).Selected = True
            PageGrid.FirstDisplayedScrollingRowIndex = 0
        ElseIf CmbPdfMergeMode.SelectedIndex = 2 Then
            If ChEachPicToPdf.Checked And ChToPdfAndMerge.Checked Then
                MsgBox("图片文件转Pdf转换完毕，共转换了" & NewPageC & "个图片文件！", vbInformation, "消息")
            Else
                If ChEachPicToPdf.Checked Then
                    MsgBox("Pdf文件合并处理完毕!共合并生成" & NumPDF & "个Pdf文件，共转换了" & NewPageC & "个图片文件！", vbInformation, "消息")
                Else
                    MsgBox("Pdf文件合并处理完毕!共合并生成" & NumPDF & "个Pdf文件！", vbInformation, "消息")
                End If
            End If
        ElseIf CmbPdfMergeMode.SelectedIndex = 3 Then
            ' The count shown is Indx, the last position reached in the pairing loop.
            ResultCode = MsgBox("Pdf文件配对合并完毕，共配对合并" & Indx & "个文件！" & vbCrLf & "要打开输出目录吗？", vbYesNo + vbInformation, "消息")
            If ResultCode = vbYes Then OpenFolder(TOutputDir.Text, False, False)
            PrintProgressBar.Value = 0
        End If

        ' Unlocks what was locked before merging and enables ChSaveAs.
        SetControlsState(False)
        Grp1.Enabled = True
        ChSaveAs.Enabled = True
    End Sub

End Class
