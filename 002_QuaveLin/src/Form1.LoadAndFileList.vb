Imports Aspose.Pdf
Imports Aspose.Pdf.Devices
Imports System.IO
Imports QuaveLin.通用
Imports System.Drawing.Printing
Imports System.Management
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports ThoughtWorks.QRCode.Codec
Imports Aspose.Words
Imports Aspose.Imaging.ImageOptions

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Renders pages StartPage to EndPage of PdfFile to JPEG files in Savepath and returns how many
    ''' were written, or -1 when the range is empty. When IsVld is False, it stops once half the
    ''' range is done. Quality, xResolution and yResolution go to the JPEG device.
    ''' </summary>
    Public Function ConvertPdfToImages(ByVal PdfFile As String, ByVal LicenseFile As String, ByVal Savepath As String, ByVal SaveName As String, ByVal SaveExt As String, Optional ByVal Quality As Integer = 98, Optional ByVal StartPage As Integer = 1, Optional ByVal EndPage As Integer = 0, Optional ByVal SaveToImgFile As String = "", Optional ByVal xResolution As Integer = 600, Optional ByVal yResolution As Integer = 600, Optional ByVal IsVld As Boolean = False, Optional ByRef NoTip As Boolean = False, Optional ToGray As Boolean = False) As Integer
        '文件转换为图片
        '将Pdf第StartPage到EndPage页面以指定的分辨率转换为Jpg图片，返回转换到内存流中得图片个数
        HasExit = False
        Dim lic As New Aspose.Pdf.License
        On Error Resume Next
        ' The license is set from the passed file before the document opens. While Resume Next is
        ' in force, a failing call is skipped.
        lic.SetLicense(LicenseFile)
        Dim PDF1 As New Aspose.Pdf.Document(PdfFile) '打开原始PDF文件
        Dim img As New Aspose.Pdf.Image
        Dim PageCount As Integer

        ' An EndPage of 0, or one past the last page, means the last page. For example, a 10-page
        ' file with EndPage 0 or 15 gives EndPage 10.
        If EndPage <= 0 Or EndPage > PDF1.Pages.Count Then EndPage = PDF1.Pages.Count
        ' For example, StartPage 12 on a 10-page file returns -1 after the document is disposed,
        ' and nothing is written.
        If StartPage > EndPage Or StartPage > PDF1.Pages.Count Then
            PDF1.Dispose()
            PDF1 = Nothing
            Return -1
        End If

        Dim Total As Integer
        ' Total is the number of pages in the range. It is used only for the half-way stop at the
        ' end of the loop.
        Total = EndPage - StartPage + 1

        For i = StartPage To EndPage
            Dim pg As Aspose.Pdf.Page = PDF1.Pages(i)
            Dim imgDev As Aspose.Pdf.Devices.JpegDevice
            ' The device is sized from the page's width and height, cast to Integer, and takes the
            ' chosen resolution and quality.
            imgDev = New Aspose.Pdf.Devices.JpegDevice(CInt(pg.PageInfo.Width), CInt(pg.PageInfo.Height), New Aspose.Pdf.Devices.Resolution(xResolution, yResolution), Quality)
            ' Each page gets a new stream. It is rewound after rendering so that the copy into the
            ' byte buffer reads from the start.
            img.ImageStream = New MemoryStream()
            imgDev.Process(pg, img.ImageStream) '把当前页面转换为图片，保存于流中
            img.ImageStream.Seek(0, SeekOrigin.Begin)
            PageCount = PageCount + 1 '图片数量

            ' After the range check this condition always holds, so every rendered page is
            ' written. Both inner branches build the same name: Savepath\SaveName_N.SaveExt for a
            ' range, where N is the count of images so far, or Savepath\SaveName.SaveExt for a
            ' single page. For example, pages 3 to 5 give _1, _2 and _3, not the page numbers.
            If SaveToImgFile <> "" Or EndPage >= StartPage Then
                If SaveToImgFile = "" Then
                    If StartPage <> EndPage Then
                        SaveToImgFile = Savepath & "\" & SaveName & "_" & PageCount & "." & SaveExt
                    Else
                        SaveToImgFile = Savepath & "\" & SaveName & "." & SaveExt
                    End If
                Else
                    If EndPage <> StartPage Then
                        SaveToImgFile = Savepath & "\" & SaveName & "_" & PageCount & "." & SaveExt
                    Else
                        SaveToImgFile = Savepath & "\" & SaveName & "." & SaveExt
                    End If
                End If
                '保存到文件
                Dim fs As New FileStream(SaveToImgFile, FileMode.Create, FileAccess.Write)
                ' The whole stream is copied into a buffer of its length. It is then written to a
                ' file that FileMode.Create replaces if it already exists.
                Dim data() As Byte = New Byte(img.ImageStream.Length - 1) {}
                img.ImageStream.Read(data, 0, img.ImageStream.Length) '先把原始图片数据加载到Data()中
                On Error Resume Next
                fs.Write(data, 0, img.ImageStream.Length) '存到磁盘
                On Error Resume Next
                fs.Flush()
                fs.Close()
                fs.Dispose()
                fs = Nothing
            End If

            ' For example, page 4 of a range ending at 10 sets "4/10".
            ProgInfos = i & "/" & EndPage

            ' Without validation, the loop ends once the count reaches half the range. A 5-page
            ' range stops after 3 images (3 >= 2.5), and a 1-page range still gives its one image.
            If Not IsVld And PageCount >= Total / 2 Then Exit For
        Next

        PDF1.Dispose()
        PDF1 = Nothing
        ' This is the count of images written. It is below Total when the half-way stop ends the
        ' loop.
        Return PageCount
    End Function

    Private Function CutoutImage(ByVal ImageFile As String, ByVal OutPngFile As String) As System.Drawing.Image
    End Function

    ''' <summary>
    ''' Adds a red, dash-bordered date form field showing today's date at x, with y measured from
    ''' the page top, then saves the document. With AllPage False, only the first page that falls in
    ''' PageRange gets the field, because the loop exits after it. With AllPage True, every page
    ''' gets one. Returns True once saved.
    ''' </summary>
    Public Function AddAutoUpdateDTField(ByVal InputPdf As String, ByVal PageRange As String, Optional ByVal SaveAsFile As String = "", Optional ByVal x As Integer = 100, Optional ByVal y As Integer = 700, Optional ByVal FontSize As Integer = 40, Optional AllPage As Boolean = False) As Boolean
        Dim lic As New Aspose.Pdf.License
        lic.SetLicense(AppPath & "\Aspose.Total(202304).lic")
        Dim yPos As Integer, Height As Integer
        Dim document As New Aspose.Pdf.Document(InputPdf)
        Dim pc As Integer = document.Pages.Count
        document.Decrypt()

        ' The label is used to measure the text. Its text and font are set first, and then its
        ' width and height become the field's size.
        LInsertScale.Text = Date.Today
        LInsertScale.Font = New System.Drawing.Font("微软雅黑", FontSize)
        ' GetPageRanges receives the range text and the page count. Each returned item is read
        ' below as "s" or "s-c".
        Dim Prgs() As String = GetPageRanges(PageRange, pc)
        Dim Pgok As Boolean
        Dim w As Integer = LInsertScale.Width
        Dim h As Integer = LInsertScale.Height
        For k = 1 To pc
            Pgok = True
            If Not AllPage Then
                Pgok = False
                For Each Pg As String In Prgs
                    Pg = Pg.Trim
                    If Pg <> "" Then
                        ' For example, "5-2" gives s 5 and c 2, which are swapped to 2..5. "3" has
                        ' no second part, so reading it raises, the error is skipped and c becomes
                        ' 3. A 0 on either side means the last page.
                        Dim Pgs() As String = Pg.Split("-")
                        On Error Resume Next
                        Dim s As Integer
                        s = CInt(Pgs(0))
                        On Error Resume Next
                        If s = 0 Then s = pc
                        ' This On Error statement clears Err, so the check after the second CInt
                        ' sees only that conversion's error.
                        On Error Resume Next
                        Dim c As Integer
                        c = CInt(Pgs(1))
                        If Err.Number <> 0 Then c = s
                        If c = 0 Then c = pc
                        If s > c Then
                            Dim t As Integer = s
                            s = c
                            c = t
                        End If
                        If k >= s And k <= c Then Pgok = True : Exit For
                    End If
                Next
            End If
            If Pgok Then
                Dim Pg As Aspose.Pdf.Page = document.Pages(k)
                Height = Pg.PageInfo.Height
                ' PDF y runs up from the bottom, so the offset from the top is turned round. For
                ' example, an 842-high page with y 700 gives yPos 142.
                yPos = Height - y
                Dim textdf As Aspose.Pdf.Forms.DateField
                textdf = New Aspose.Pdf.Forms.DateField(Pg, New Aspose.Pdf.Rectangle(x, yPos, x + w, yPos + h, True))

                ' Every field gets this same name, and the open script below looks it up by that
                ' name.
                textdf.PartialName = "dateField1"
                textdf.Value = LInsertScale.Text
                Dim border As New Annotations.Border(textdf)

                '设置线宽
                border.Width = 5
                '创建虚线
                border.Dash = New Annotations.Dash(1, 1)

                '设置边框
                textdf.Border = border

                textdf.Color = Aspose.Pdf.Color.Red

                document.Form.Add(textdf, k)
                'add action to automatically select/show current date
                Dim strSc As String = "var w = this.getField('" + textdf.PartialName + "'); " + "w.value = new Date();"
                ' The document's open action runs script that sets that field to the current date
                ' whenever the file is opened. Each added field replaces the action with the same
                ' script.
                document.OpenAction = New Annotations.JavascriptAction(strSc)
            End If
            If Pgok And Not AllPage Then Exit For
        Next

        ' For example, "out" becomes "out.pdf" and "out.txt" becomes "out.txt.pdf". An empty
        ' SaveAsFile overwrites InputPdf.
        If SaveAsFile <> "" AndAlso IO.Path.GetExtension(SaveAsFile).ToLower <> ".pdf" Then SaveAsFile &= ".pdf"
        If SaveAsFile <> "" Then document.Save(SaveAsFile) Else document.Save(InputPdf)

        document.Dispose()
        document = Nothing
        Return True
    End Function

    ''' <summary>
    ''' Startup requires a command-line argument. With none, the app beeps and ends. The argument
    ''' also decides IsValidated.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Cmd As String = Command.Trim
        If Cmd = "" Then
            Beep()
            End
        End If

        LRefreshPrinters_Click(sender, e)
        On Error Resume Next
        ' Reads the default value of the acrobat open command. If any key is missing, the
        ' following steps fail and are skipped under Resume Next.
        Dim AdobeKey As Microsoft.Win32.RegistryKey = Registry.ClassesRoot.OpenSubKey("acrobat").OpenSubKey("shell").OpenSubKey("open").OpenSubKey("command")
        AdobeAppPath = AdobeKey.GetValue("")
        ResultCode = InStrRev(AdobeAppPath, "\") ' "C:\Program Files\Adobe\Reader 9.0\Reader\Acrord32.exe" "%1"
        ' Cutting at the last backslash and then dropping the first character turns the quoted
        ' command line into the program's folder, without its opening quote.
        AdobeAppPath = Strings.Left(AdobeAppPath, ResultCode - 1)
        AdobeAppPath = Mid(AdobeAppPath, 2)
        TmpPath = Environ("temp")
        ' True only when the stored value is "1". The default of 0 gives False.
        VLDAdobe = GetSetting("TordeLinTools", "Default", "VLDAdobe", 0) = "1"
        SaveSetting("TordeLinTools", "Default", "AppOver", 0)
        ' True when the argument is "1", or "true" in any letter case.
        IsValidated = Cmd = "1" Or LCase(Cmd) = "true" Or 0
        AppPath = Path.GetDirectoryName(Application.ExecutablePath)
        ' AppPath is set just above, so the bitmap and license paths resolve next to the
        ' executable.
        RotOpacityBitmap = Bitmap.FromFile(AppPath & "\RotOpacity.png")

        LicFile = AppPath & "\Aspose.Total(202304).lic"
        Dim lic As New Aspose.Pdf.License
        ' The same license file is applied to the Pdf, Words and Imaging libraries.
        lic.SetLicense(LicFile)
        Dim lic3 As New Aspose.Words.License
        lic3.SetLicense(LicFile)
        Dim ImgLic As New Aspose.Imaging.License
        ImgLic.SetLicense(LicFile)

        PreFolder = GetSetting("TordeLinTools", "Default", "PreFolder", "")
        CmbFunction.SelectedIndex = 0
        DGColumnWidth = PageGrid.Columns(2).Width
        CmbPdfMergeMode.SelectedIndex = 0
        CmbPdfRenameRule.SelectedIndex = 0
        ' Adds 12 entries, from 0.5秒 to 6秒 in half-second steps. For example, i = 15 gives "1.5秒".
        For i = 5 To 60 Step 5
            CmbMuteTime.Items.Add(i / 10 & "秒")
        Next
        CmbMuteTime.SelectedIndex = 0
        CmbDrawAsImgType.SelectedIndex = 0
        CmbDrawRenameMode.SelectedIndex = 0
        CmbDataPattern.SelectedIndex = 0
        CmbPageHandle.SelectedIndex = 0
        CmbPdfToImageType.SelectedIndex = 0
        CmbSplitPdf.SelectedIndex = 0
        CmbPdfInsert.SelectedIndex = 0
        CmbPageCopy.SelectedIndex = 0
        CmbPrinters.SelectedIndex = 0
        CmbColorPrinter.SelectedIndex = 0
        CmbPrintRange.SelectedIndex = 0
        CmbPrintInsertPage.SelectedIndex = 0
        CmbPdfConvertTo.SelectedIndex = 0
        CmbTextPosition.SelectedIndex = 0
        CmbLogoPosition.SelectedIndex = 0
        CmbPdfDataMode.SelectedIndex = 0
        CmbPdfPageRange.SelectedIndex = 0
        CmbPdfPageRotate.SelectedIndex = 0
        CmbPdfWaters.SelectedIndex = 0
        CmbPdfWaterPos.SelectedIndex = 0
        CmbPdfWaterPages.SelectedIndex = 4
        CmbPdfWaterPos2.SelectedIndex = 2
        LWaterPre.BackColor = System.Drawing.Color.Transparent
        ' These controls are made children of PicPre, so their transparent backgrounds show the
        ' preview picture instead of the form.
        LWaterPre.Parent = PicPre
        PicFor.Parent = PicPre
        PicFor.BackColor = System.Drawing.Color.Transparent
        LHidePre.Parent = PicPre
        LHidePre.Location = PicPre.Location
        For Each Ft As System.Drawing.FontFamily In System.Drawing.FontFamily.Families
            CmbWaterFontname.Items.Add(Ft.Name)
        Next

        ' Convert.exe is created from Convert.dll when it is missing. FormClosing deletes
        ' Convert.exe again.
        If Dir(AppPath & "/Convert.exe") = "" Then
            On Error Resume Next
            FileCopy(AppPath & "/Convert.dll", AppPath & "/Convert.exe")
        End If
        CmbWaterText.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Clicking a cell in column 0 flips its mark between "√" and "". Header clicks (row -1) and
    ''' other columns do nothing. An empty cell compares equal to "" and becomes checked.
    ''' </summary>
    Private Sub DG_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles PageGrid.CellClick
        If e.RowIndex >= 0 Then
            If e.ColumnIndex = 0 Then
                If PageGrid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = "" Then
                    PageGrid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = "√"
                Else
                    PageGrid.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = ""
                End If
            End If
        End If
    End Sub

    Private Sub TOutputDir_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TOutputDir.Validating
        ' After trimming, the characters " | < > ? * and ! are removed.
        TOutputDir.Text = TOutputDir.Text.Trim
        Dim t As String = TOutputDir.Text
        t = Replace(t, """", "")
        t = Replace(t, "|", "")
        t = Replace(t, "<", "")
        t = Replace(t, ">", "")
        t = Replace(t, "?", "")
        t = Replace(t, "*", "")
        t = Replace(t, "!", "")
        TOutputDir.Text = t
        ' An empty result, or a folder that does not exist, puts the Tag text back. The Tag text
        ' itself is accepted without the existence check.
        If TOutputDir.Text = "" Then
            TOutputDir.Text = TOutputDir.Tag
        ElseIf TOutputDir.Text <> TOutputDir.Tag And Dir(TOutputDir.Text, FileAttribute.Directory) = "" Then
            TOutputDir.Text = TOutputDir.Tag
        End If
    End Sub

    Private Sub TOutputDir_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TOutputDir.DoubleClick
        MenuSubOutputDir_Click(sender, e)
    End Sub

    Private Sub TInputDir_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TInputDir.DoubleClick
        MenuSubInputDir_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Works like the output-folder picker, but without the new-folder button, and it fills the
    ''' input box. Both pickers share PreFolder.
    ''' </summary>
    Private Sub MenuSubInputDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSubInputDir.Click
        FO.Description = "指定输入目录"
        FO.ShowNewFolderButton = False
        FO.SelectedPath = PreFolder
        If FO.ShowDialog() = Windows.Forms.DialogResult.Cancel Then Exit Sub
        If FO.SelectedPath <> "" Then
            TInputDir.Text = FO.SelectedPath
            PreFolder = FO.SelectedPath
            SaveSetting("TordeLinTools", "Default", "PreFolder", PreFolder)
        End If
    End Sub

    ''' <summary>
    ''' Adds one grid row per matching file in MainDir, using the same cell layout as
    ''' MenuSubAddFiles. It then recurses into subfolders when IncludeSubfold is set. Abort ends the
    ''' search at the next file or folder.
    ''' </summary>
    Private Function SearchFiles(ByVal MainDir As String, Optional ByVal Ext As String = "*.*", Optional ByVal IncludeSubfold As Boolean = False)
        Dim fil As String, LstDirectory As String
        Dim MufExt As Boolean = False
        Dim FileNoExt As String, ExtName As String
        If Ext = "*.*" Then
            fil = Dir(MainDir & "/*.*") '设置查找条件  
        ElseIf InStrRev(Ext, ".") <> InStr(Ext, ".") Then
            fil = Dir(MainDir & "/*.*") '设置查找条件  
            MufExt = True
        Else
            fil = Dir(MainDir & "/" & Ext) '设置查找条件  
        End If

        If fil <> "" And fil <> "." And fil <> ".." Then
            LstDirectory = MainDir
            Do ' 开始检索文件  
                FileNoExt = Path.GetFileNameWithoutExtension(fil)
                ExtName = Mid(Path.GetExtension(fil), 2)
                ' The extension is matched as a whole entry, ignoring case. For example, "a.DOCX"
                ' matches ";*.docx;" inside ";*.doc;*.docx;", while "a.do" does not.
                If (MufExt AndAlso (";" & Ext.ToLower & ";").Contains(";*." & ExtName.ToLower & ";")) Or Not MufExt Then
                    PageGrid.Rows.Add("√")
                    PageGrid.Rows.Item(PageGrid.Rows.Count - 1).Cells(1).Value = FileNoExt
                    PageGrid.Rows.Item(PageGrid.Rows.Count - 1).Cells(2).Value = ExtName
                    PageGrid.Rows.Item(PageGrid.Rows.Count - 1).Cells(3).Value = LstDirectory
                    LFilesList.Text = LFilesList.Tag & PageGrid.Rows.Count
                End If
                Application.DoEvents()
                If GetPrintingInfos.Abort Then Exit Function
                ' Dir() with no argument continues the last search. That is why subfolders are
                ' searched only after this loop ends: a recursive Dir call would otherwise reset
                ' this listing.
                fil = Dir() ' 继续检索  
            Loop While fil <> ""
        End If
        If IncludeSubfold And Not GetPrintingInfos.Abort Then
            Dim LstSubdir() As String
            ' If a recursive call raises UnauthorizedAccessException, that subfolder is skipped
            ' and the next one is tried.
            LstSubdir = IO.Directory.GetDirectories(MainDir)    '得到目录MainDir里的所有子目录  
            For Each fil In LstSubdir
                Try
                    SearchFiles(fil, Ext, IncludeSubfold)
                Catch ex As UnauthorizedAccessException
                End Try
                If GetPrintingInfos.Abort Then Exit For
            Next
        End If
    End Function

    Private Sub MenuSubReadFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSubReadFiles.Click
        ' An empty box, or one still showing its Tag text, counts as no folder chosen. The user
        ' gets a message and the folder picker opens.
        If TInputDir.Text.Trim = "" Or TInputDir.Text.Trim = TInputDir.Tag Then
            MsgBox("请先指定输入目录！", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "消息")
            TInputDir_DoubleClick(sender, e)
        Else
            GetPrintingInfos.Abort = False
            MenuFiles.Enabled = False : MenuOperations.Enabled = False : MenuStop.Visible = True
            CmbFunction.Enabled = False : PageGrid.Enabled = False : TInputDir.Enabled = False
            On Error Resume Next
            PageGrid.Rows(0).Selected = False
            Dim Ext As String = ""
            ' These are the same extension choices as the file dialog filters in MenuSubAddFiles,
            ' written as the semicolon list that SearchFiles splits.
            If CmbFunction.SelectedIndex = 5 Then '转换PDF为其他文件时，搜索特定类型文件
                If CmbPdfConvertTo.SelectedIndex <= 5 Then
                    Ext = "*.pdf"
                ElseIf CmbPdfConvertTo.SelectedIndex = 6 Then
                    Ext = "*.doc;*.docx"
                ElseIf CmbPdfConvertTo.SelectedIndex = 7 Then
                    Ext = "*.txt"
                ElseIf CmbPdfConvertTo.SelectedIndex = 8 Then
                    Ext = "*.jpg;*.jpeg;*.png;*.gif;*.tif;*.tiff;*.bmp"
                ElseIf CmbPdfConvertTo.SelectedIndex = 9 Then
                    Ext = "*.tif;*.tiff"
                End If
            Else
                If ChPdfMergeFromPics.Checked And CmbFunction.SelectedIndex = 1 Then
                    Ext = "*.jpg;*.jpeg;*.png;*.gif;*.tif;*.tiff;*.bmp"
                ElseIf ChPdfImage.Checked And CmbFunction.SelectedIndex = 1 Then
                    Ext = "*.jpg;*.jpeg;*.png;*.gif;*.tif;*.tiff;*.bmp;*.pdf"
                ElseIf CmbFunction.SelectedIndex = 4 Then
                    If OptPrintPdf.Checked Then
                        Ext = "*.pdf"
                    ElseIf OptWord.Checked Then
                        Ext = "*.doc;*.docx"
                    Else
                        Ext = "*.doc;*.docx;*.pdf"
                    End If
                Else
                    Ext = "*.pdf"
                End If
            End If
            SearchFiles(TInputDir.Text, Ext, ChSubFolder.Checked)
            MsgBox("文件读取完毕！", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "消息")
            MenuFiles.Enabled = True : MenuOperations.Enabled = True : MenuStop.Visible = False
            CmbFunction.Enabled = True : PageGrid.Enabled = True : TInputDir.Enabled = True
            GetPrintingInfos.Abort = False
        End If
        CmbFunction.Enabled = True
    End Sub

    ''' <summary>
    ''' Begin True locks the inputs and shows the stop and pause items for a run, and False restores
    ''' them. Each call clears Abort and the progress bar and hides the resume item.
    ''' </summary>
    Private Sub SetControlsState(Optional ByVal Begin As Boolean = True)
        GetPrintingInfos.Abort = False
        MenuFiles.Enabled = Not Begin : MenuOperations.Enabled = Not Begin : MenuStop.Visible = Begin
        CmbFunction.Enabled = Not Begin : PageGrid.Enabled = Not Begin : TInputDir.Enabled = Not Begin
        TOutputDir.Enabled = Not Begin
        ChSubFolder.Enabled = Not Begin
        ChSaveAs.Enabled = Not Begin
        ChKeepDir.Enabled = Not Begin
        PrintProgressBar.Value = 0
        Grp1.Enabled = Not Begin
        Grp2.Enabled = Not Begin
        Grp3.Enabled = Not Begin
        Grp4.Enabled = Not Begin
        Grp5.Enabled = Not Begin
        MenuPause.Visible = Begin : MenuResume.Visible = False
        Grp6.Enabled = Not Begin : Grp7.Enabled = Not Begin
    End Sub

    Private Sub MenuOpRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuOpRun.Click
        ' The pause and resume flags and Abort are cleared before each run. VIPLogin gets
        ' IsValidated ByRef, so a login that succeeds here takes effect for the run it starts.
        OpPause = False : OpResume = False : GetPrintingInfos.Abort = False
        VIPLogin(IsValidated, "您尚未会员登录，将只处理部分即提前终止处理。")
        ' Index 0 means no mode was chosen. Index 0, and any index above 7, shows a message and
        ' switches the box to 1 without running anything.
        Select Case CmbFunction.SelectedIndex
            Case 7
                CmdAddWater_Click(sender, e)
            Case 6
                CmdPdfLook_Click(sender, e)
            Case 5
                CmdPdfConverter_Click(sender, e)
            Case 4
                CmdBatPrints_Click(sender, e)
            Case 3
                CmdPagesHandle_Click(sender, e)
            Case 0
                MsgBox("请先选择操作模式！", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "消息")
                CmbFunction.SelectedIndex = 1
            Case 1
                CmdPdfMerge_Click(sender, e)
            Case 2
                CmdDrawMedia_Click(sender, e)
            Case Else
                MsgBox("功能尚未开通，敬请期待！", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "消息")
                CmbFunction.SelectedIndex = 1
        End Select
    End Sub

End Class
