' Partial form code that prepares watermark images and keeps the watermark, page-range, PDF-source
' and media-list controls consistent. SetOpacity scales a bitmap's alpha channel. ImageRotate
' normalises an angle and passes it to one of four quadrant helpers; each sizes a new canvas to
' the rotated bounds, draws the source through a transform and turns black pixels transparent. The
' other handlers do four kinds of work: they validate or reset text boxes, often falling back to
' the value kept in the control's Tag; they toggle which controls are enabled; they pick files
' through the shared FileOpen dialog; and they maintain lists whose counts are echoed in button
' captions.
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns a copy of SrcImg whose alpha bytes are multiplied by Opacity/255, so the default 255
    ''' leaves alpha unchanged and 127.5 halves it; colour bytes are untouched. Because SrcImg is
    ''' ByRef, the caller's variable is also repointed to the new bitmap, and the bitmap it referred
    ''' to before is not disposed here.
    ''' </summary>
    Private Function SetOpacity(ByRef SrcImg As Bitmap, Optional ByVal Opacity As Single = 255) As Bitmap
        Dim TempBmp As Bitmap = SrcImg.Clone
        ' Opacity is expected in 0 to 255; a larger or negative value can push a product outside 0
        ' to 255, and the conversion to Byte then throws.
        Opacity = Opacity / 255
        Dim BmpData As New BitmapData
        Dim SetBmp As New Bitmap(TempBmp)
        Dim SetRect As New Rectangle(0, 0, TempBmp.Width, TempBmp.Height)
        ' Locking as 32bppArgb fixes the layout at four bytes per pixel in the order blue, green,
        ' red, alpha, whatever the source format, which is what the stride-4 loop and the i + 3
        ' offset rely on.
        BmpData = SetBmp.LockBits(SetRect, ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
        Dim bitmapbyte(BmpData.Stride * BmpData.Height) As Byte
        System.Runtime.InteropServices.Marshal.Copy(BmpData.Scan0, bitmapbyte, 0, bitmapbyte.Length - 1)
        Dim A As Double = 0
        For i As Int32 = 0 To bitmapbyte.Length - 4 Step 4
            ' Example: stored alpha 200 with Opacity 127.5 gives 200 * 0.5 = 100.
            A = bitmapbyte(i + 3)
            A = A * Opacity
            bitmapbyte(i + 3) = CType(A, Byte)
        Next
        ' The edited buffer has to be copied back before UnlockBits, otherwise the changes never
        ' reach the bitmap.
        System.Runtime.InteropServices.Marshal.Copy(bitmapbyte, 0, BmpData.Scan0, bitmapbyte.Length - 1)
        SetBmp.UnlockBits(BmpData)
        ' Cloning before SetBmp is disposed gives the caller a bitmap that outlives the locked
        ' working copy.
        SrcImg = CType(SetBmp.Clone, Bitmap)
        SetBmp.Dispose()
        SetBmp = Nothing
        TempBmp.Dispose()
        TempBmp = Nothing
        Return SrcImg
    End Function

    ''' <summary>
    ''' Returns the source rotated clockwise by degree on a canvas enlarged to fit. It returns
    ''' Nothing when the source is Nothing or when any helper throws, since the empty Catch discards
    ''' the error.
    ''' </summary>
    Private Function ImageRotate(ByVal imgSource As Image, ByVal degree As Integer) As Image
        '将角度范围限制在0-360之间  
        degree = degree Mod 360
        ' Mod keeps the sign of the dividend, so -30 stays -30 and becomes 330 here; 450 becomes
        ' 90 and goes to Rotate90_180.
        If degree < 0 Then degree = 360 + degree
        If imgSource Is Nothing Then Return Nothing
        Dim SetImg As Image = Nothing   '待返回的图像  
        Try
            '对于90*N度的倍数，宽高会对调。所以分类计算  
            Select Case degree

                ' Each helper receives the full angle but measures its canvas from the angle's
                ' offset into its own quadrant.
                Case 0 To 89
                    SetImg = Rotate0_90(imgSource, degree)
                Case 90 To 179
                    SetImg = Rotate90_180(imgSource, degree)
                Case 180 To 269
                    SetImg = Rotate180_270(imgSource, degree)
                Case 270 To 359
                    SetImg = Rotate270_360(imgSource, degree)

            End Select
        Catch
        End Try
        Return SetImg
    End Function

    ''' <summary>
    ''' For 0 to 89 degrees the rotated rectangle's bounds are W cos + H sin wide and W sin + H cos
    ''' high. For a 100x50 image at 30 degrees that is 111.6 by 93.3, stored as 112 by 93. Rotating
    ''' clockwise about the origin swings the bottom-left corner to x = -H sin, so shifting right by
    ''' H sin (25 in the example) keeps the whole image inside the canvas. Every black pixel becomes
    ''' transparent, including black in the source itself.
    ''' </summary>
    Private Function Rotate0_90(ByVal img As Image, ByVal degree As Integer) As Image
        Dim SetImg As Bitmap
        Dim PI As Double = degree / 180 * 3.14159265
        Dim w As Integer = img.Width * Math.Cos(PI) + img.Height * Math.Sin(PI)
        Dim h As Integer = img.Width * Math.Sin(PI) + img.Height * Math.Cos(PI)
        SetImg = New Bitmap(w, h, PixelFormat.Format24bppRgb)
        Dim g As Graphics = Graphics.FromImage(SetImg)
        g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        '移动图片  
        g.TranslateTransform(img.Height * Math.Sin(PI), 0)
        '然后以原点为中心旋转  
        g.RotateTransform(degree)
        '绘制图片  
        g.DrawImage(img, New Rectangle(0, 0, img.Width, img.Height))
        SetImg.MakeTransparent(Color.Black)  '透明空白处  
        Return SetImg
    End Function


    ''' <summary>
    ''' Handles 90 to 179 by measuring with the angle minus 90 and swapping width and height,
    ''' because a further quarter turn exchanges the sides of the bounding box. At exactly 90
    ''' degrees the canvas is H by W, and the translation (H, 0) maps each source point (x, y) to (H
    ''' - y, x), which fills the canvas exactly.
    ''' </summary>
    Private Function Rotate90_180(ByVal img As Image, ByVal degree As Integer) As Image
        Dim SetImg As Bitmap
        Dim PI As Double = (degree - 90) / 180 * 3.14159265
        Dim w As Integer = img.Width * Math.Cos(PI) + img.Height * Math.Sin(PI)
        Dim h As Integer = img.Width * Math.Sin(PI) + img.Height * Math.Cos(PI)
        SetImg = New Bitmap(h, w, PixelFormat.Format24bppRgb)
        Dim g As Graphics = Graphics.FromImage(SetImg)
        g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        '移动图片  
        g.TranslateTransform(h, img.Height * Math.Sin(PI))
        '然后以原点旋转  
        g.RotateTransform(degree)
        '绘制图片  
        g.DrawImage(img, New Rectangle(0, 0, img.Width, img.Height))
        SetImg.MakeTransparent(Color.Black)  '透明空白处  
        Return SetImg
    End Function

    ''' <summary>
    ''' Handles 180 to 269 using the angle minus 180 with unswapped bounds; at exactly 180 the
    ''' translation is (W, H), so (x, y) lands on (W - x, H - y).
    ''' </summary>
    Private Function Rotate180_270(ByVal img As Image, ByVal degree As Integer) As Image
        Dim SetImg As Bitmap
        Dim PI As Double = (degree - 180) / 180 * 3.14159265
        Dim w As Integer = img.Width * Math.Cos(PI) + img.Height * Math.Sin(PI)
        Dim h As Integer = img.Width * Math.Sin(PI) + img.Height * Math.Cos(PI)
        SetImg = New Bitmap(w, h, PixelFormat.Format24bppRgb)
        Dim g As Graphics = Graphics.FromImage(SetImg)
        g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        '移动图片  
        g.TranslateTransform(img.Width * Math.Cos(PI), h)
        '然后以原点旋转  
        g.RotateTransform(degree)
        '绘制图片  
        g.DrawImage(img, New Rectangle(0, 0, img.Width, img.Height))
        SetImg.MakeTransparent(Color.Black)  '透明空白处  
        Return SetImg
    End Function


    ''' <summary>
    ''' Routes opacity changes into the rotation-angle handler with the same sender and arguments,
    ''' so both controls share one reaction.
    ''' </summary>
    Private Sub NSYOpacity_ValueChanged(sender As Object, e As EventArgs) Handles NSYOpacity.ValueChanged
        NRotateAngle_ValueChanged(sender, e)
    End Sub

    ''' <summary>
    ''' Text-only mode pins the angle to 0, opacity to 100 and font size to 12, and locks the first
    ''' two; leaving it restores 45, 50 and 80 and unlocks them. The values are assigned before the
    ''' enabled state, and an assignment that changes NSYOpacity's value also reaches the rotation
    ''' handler through the handler above.
    ''' </summary>
    Private Sub ChSYTextOnly_CheckedChanged(sender As Object, e As EventArgs) Handles ChSYTextOnly.CheckedChanged
        If ChSYTextOnly.Checked Then
            NRotateAngle.Value = 0
            NSYOpacity.Value = 100
            NWaterFontSize.Value = 12
        Else
            NRotateAngle.Value = 45
            NSYOpacity.Value = 50
            NWaterFontSize.Value = 80

        End If
        If ChSYTextOnly.Checked Then
            NRotateAngle.Enabled = False
            NSYOpacity.Enabled = False
        Else
            NRotateAngle.Enabled = True
            NSYOpacity.Enabled = True
        End If
    End Sub

    Private Sub PicPre_Click(sender As Object, e As EventArgs) Handles PicPre.Click

    End Sub

    ''' <summary>
    ''' Handles 270 to 359 using the angle minus 270 with swapped bounds; at exactly 270 the
    ''' translation (0, W) maps (x, y) to (y, W - x).
    ''' </summary>
    Private Function Rotate270_360(ByVal img As Image, ByVal degree As Integer) As Image
        Dim SetImg As Bitmap
        Dim PI As Double = (degree - 270) / 180 * 3.14159265
        Dim w As Integer = img.Width * Math.Cos(PI) + img.Height * Math.Sin(PI)
        Dim h As Integer = img.Width * Math.Sin(PI) + img.Height * Math.Cos(PI)
        SetImg = New Bitmap(h, w, PixelFormat.Format24bppRgb)
        Dim g As Graphics = Graphics.FromImage(SetImg)
        g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        '移动图片  
        g.TranslateTransform(0, img.Width * Math.Cos(PI))
        '然后以原点旋转  
        g.RotateTransform(degree)
        '绘制图片  
        g.DrawImage(img, New Rectangle(0, 0, img.Width, img.Height))
        SetImg.MakeTransparent(Color.Black)  '透明空白处  
        Return SetImg
    End Function

    Private Sub CmbPdfPairedWater_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbPdfPairedWater.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Shows the numbered JPEG in the application folder that matches the selection, with index 0
    ''' loading 1.jpg. Errors are ignored, so a missing or unreadable file leaves the preview as it
    ''' was, and the Err check makes the preview visible only after a successful load.
    ''' </summary>
    Private Sub CmbDelPicIndex_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbDelPicIndex.SelectedIndexChanged
        On Error Resume Next
        PicPre.Image = Image.FromFile(AppPath & "/" & (CmbDelPicIndex.SelectedIndex + 1) & ".jpg")
        If Err.Number = 0 Then PicPre.Visible = True
    End Sub

    ''' <summary>
    ''' Column 0 and the header row (index -1) are ignored. Cell 6 is expected to hold a media
    ''' extension and a path joined by a bar, such as mp3|dir/a.pdf, which gives type mp3 and folder
    ''' dir. A value without a bar leaves ResultCode at 0, and Left with length -1 then throws.
    ''' </summary>
    Private Sub DG_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles PageGrid.CellDoubleClick
        If e.ColumnIndex <> 0 And e.RowIndex >= 0 Then
            ' And is a bitwise test here between the row count and the comparison result; it is
            ' true only when there is at least one row and the menu Tag is "1".
            If PageGrid.Rows.Count And MenuOpMergerMedia.Tag = "1" Then
                Dim MedType As String = ""
                Dim TFile As String = ""
                Dim FileName As String = CStr(PageGrid.Rows(e.RowIndex).Cells(6).Value)
                ResultCode = InStr(FileName, "|")
                MedType = Microsoft.VisualBasic.Left(FileName, ResultCode - 1)
                TFile = Path.GetDirectoryName(Mid(FileName, ResultCode + 1))
                ' Looks first in the extraction subfolder. When that has no match, the first
                ' occurrence of that subfolder segment is removed from the folder path and the
                ' folder itself is searched.
                FileName = Dir(TFile & "/提取的音频集/*." & MedType)
                If FileName = "" Then
                    TFile = Replace(TFile, "/提取的音频集/", "/", 1, 1)
                    FileName = Dir(TFile & "/*." & MedType)
                End If
                If FileName <> "" And FileName <> "." And FileName <> ".." Then
                    ListBox1.Items.Clear()
                    Do While FileName <> ""
                        ListBox1.Items.Add(TFile & "/提取的音频集/" & FileName)
                        ListBox1.SelectedIndex = ListBox1.Items.Count - 1
                        ' Dir with no argument returns the next match of the pattern given above,
                        ' and an empty string once all are listed; selecting each new item leaves
                        ' the last one selected.
                        FileName = Dir()
                    Loop
                    ' Merging needs more than one file, so the merge menu is shown only then and
                    ' hidden otherwise.
                    If ListBox1.Items.Count > 1 Then
                        MsgBox("提取出来的待合并的音频/视频文件列表加载完毕！请稍后执行【菜单】-->【操作】-->【合并提取的音频(M)】进行逐一人工手动合并；如果需要合并所有列表中的所有Pdf中提取的音频，请勾选【合并所有】。", MsgBoxStyle.Information, "消息")
                        MenuOpMergerMedia.Visible = True
                    Else
                        MsgBox("提取出来的待合并的音频/视频文件列表加载完毕！", MsgBoxStyle.Information, "消息")
                        MenuOpMergerMedia.Visible = False
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' An empty entry falls back to the Tag for the first pattern type, or to the default
    ''' combination for type 7. For type 7 a bar-separated number is kept only if it lies between 2
    ''' and three less than the item count and has not been seen already. Each kept value is wrapped
    ''' as |n| so that Contains finds exact matches rather than substrings such as 1 inside 12.
    ''' </summary>
    Private Sub TDrawDataPattern_Validating(sender As Object, e As CancelEventArgs) Handles TDrawDataPattern.Validating
        TDrawDataPattern.Text = TDrawDataPattern.Text.Trim
        If TDrawDataPattern.Text = "" Then
            If CmbDataPattern.SelectedIndex = 0 Then
                TDrawDataPattern.Text = TDrawDataPattern.Tag
            ElseIf CmbDataPattern.SelectedIndex = 7 Then
                TDrawDataPattern.Text = "2|3|4|5|6"
            End If
            Exit Sub
        End If
        If CmbDataPattern.SelectedIndex = 7 Then
            Dim a = TDrawDataPattern.Text.Split("|")
            Dim ubA = a.GetUpperBound(0)
            Dim ns As String = ""
            Dim vn As Int32 = 0
            For i As Int32 = 0 To ubA
                vn = Val(a(i))
                ' Val turns non-numeric parts into 0, which falls below 2 and is dropped.
                If vn >= 2 And vn < CmbDataPattern.Items.Count - 2 Then
                    If Not ns.Contains("|" & CType(vn, String) & "|") Then
                        ns = ns & "|" & CType(vn, String) & "|"
                    End If
                End If
            Next
            ' Removes the leading bar and then the trailing one. Example with ten items: 3|3|9
            ' keeps only 3, since 9 exceeds 7 and the second 3 is a duplicate. That leaves "3",
            ' which has no bar, so the warning appears and the default combination is restored.
            ns = Mid(ns, 2)
            If ns <> "" Then ns = Microsoft.VisualBasic.Left(ns, ns.Length - 1)
            If ns.Contains("|") Then
                TDrawDataPattern.Text = ns
            Else
                MsgBox("组合提取时，至少指定两种不同的种类序号，否则请单独选择该类型！", MsgBoxStyle.Critical, "消息")
                TDrawDataPattern.Text = "2|3|4|5|6"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Digits, minus and backspace pass; any other typed key is swallowed with a beep. Pasted text
    ''' is not filtered here, and Validating re-parses whatever ends up in the box.
    ''' </summary>
    Private Sub CmbPageData_KeyPress(sender As Object, e As KeyPressEventArgs) Handles CmbPageData.KeyPress
        If (CStr(e.KeyChar) >= "0" And CStr(e.KeyChar) <= "9") Or (CStr(e.KeyChar) = "-") Or CStr(e.KeyChar) = vbBack Then
        Else
            e.Handled = True
            Beep()
        End If
    End Sub

    ''' <summary>
    ''' Checking this box disables the source, range, copy and rotation controls and enables the X,
    ''' Y and size inputs; unchecking reverses both groups. The any-angle option is cleared either
    ''' way. Only when the box is checked is the page range enabled, reset to 1-0 and selected for
    ''' typing.
    ''' </summary>
    Private Sub ChInsertUpdateDatetime_CheckedChanged(sender As Object, e As EventArgs) Handles ChInsertUpdateDatetime.CheckedChanged
        LScrPdfFrom.Enabled = Not ChInsertUpdateDatetime.Checked
        NPdfInsertEnd.Enabled = Not ChInsertUpdateDatetime.Checked
        CmbPageCopy.Enabled = Not ChInsertUpdateDatetime.Checked
        CmbPdfPageRotate.Enabled = Not ChInsertUpdateDatetime.Checked
        ChRotateAnyAngle.Enabled = Not ChInsertUpdateDatetime.Checked
        NPdfInsertStart.Enabled = Not ChInsertUpdateDatetime.Checked
        ChRotateAnyAngle.Checked = False
        NInsertX.Enabled = ChInsertUpdateDatetime.Checked
        NInsertY.Enabled = ChInsertUpdateDatetime.Checked
        NInsertSize.Enabled = ChInsertUpdateDatetime.Checked
        If ChInsertUpdateDatetime.Checked Then
            ChPdfToImagesAll.Enabled = True
            TPdfToImagesRange.Enabled = True
            TPdfToImagesRange.Text = "1-0"
            TPdfToImagesRange.SelectAll()
        End If
    End Sub

    Private Sub CmbPageData_Validating(sender As Object, e As CancelEventArgs) Handles CmbPageData.Validating
        ' Val reads the leading number and ignores the rest, so "12abc" becomes 12 and "abc"
        ' becomes 0; the result is clamped to ±3000 and written back.
        Dim PageData As Int32 = Val(CmbPageData.Text)
        If PageData < -3000 Then PageData = -3000
        If PageData > 3000 Then PageData = 3000
        CmbPageData.Text = PageData
    End Sub

    ''' <summary>
    ''' Any text mentioning d1 or d2, in any case, collapses to exactly that token, with d1 winning
    ''' if both appear. Otherwise spaces are removed, full-width commas become ASCII ones, runs of
    ''' commas are collapsed, and one leading and one trailing comma are cut. An empty result falls
    ''' back to the Tag.
    ''' </summary>
    Private Sub TPdfToImagesRange_Validating(sender As Object, e As CancelEventArgs) Handles TPdfToImagesRange.Validating
        If TPdfToImagesRange.Text.ToLower.Contains("d1") Then
            TPdfToImagesRange.Text = "d1"
        ElseIf TPdfToImagesRange.Text.ToLower.Contains("d2") Then
            TPdfToImagesRange.Text = "d2"
        Else
            TPdfToImagesRange.Text = TPdfToImagesRange.Text.Trim
            TPdfToImagesRange.Text = Replace(TPdfToImagesRange.Text, " ", "")
            TPdfToImagesRange.Text = Replace(TPdfToImagesRange.Text, "，", ",")
            Dim ns As Int32
            Do
                ns = TPdfToImagesRange.Text.Length
                TPdfToImagesRange.Text = Replace(TPdfToImagesRange.Text, ",,", ",")
            Loop Until ns = TPdfToImagesRange.Text.Length
            If TPdfToImagesRange.Text.StartsWith(",") Then TPdfToImagesRange.Text = Mid(TPdfToImagesRange.Text, 2)
            If TPdfToImagesRange.Text.EndsWith(",") Then TPdfToImagesRange.Text = Microsoft.VisualBasic.Left(TPdfToImagesRange.Text, TPdfToImagesRange.Text.Length - 1)
            If TPdfToImagesRange.Text.Trim = "" Then TPdfToImagesRange.Text = TPdfToImagesRange.Tag
        End If
    End Sub

    Private Sub LScrPdfFrom_DoubleClick(sender As Object, e As EventArgs) Handles LScrPdfFrom.DoubleClick
        FileOpen.Filter = "Pdf|*.pdf"
        ' The title is set only for handling modes 4 and 5; other modes keep whatever title the
        ' dialog last had.
        If CmbPageHandle.SelectedIndex = 4 Then
            FileOpen.Title = "指定待插入的源pdf文档"
        ElseIf CmbPageHandle.SelectedIndex = 5 Then
            FileOpen.Title = "指定用于替换的源pdf文档"
        End If
        FileOpen.Multiselect = False
        FileOpen.FileName = ""
        If FileOpen.ShowDialog = DialogResult.Cancel Then Exit Sub
        LScrPdfFrom.Text = FileOpen.FileName
    End Sub

    Private Sub ListBox1_DoubleClick(sender As Object, e As EventArgs) Handles ListBox1.DoubleClick
        If ListBox1.Items.Count = 0 Then Exit Sub
        Dim TheFile As String = Path.GetFileName(ListBox1.Items(ListBox1.SelectedIndex))
        Dim ThePath As String = Path.GetDirectoryName(ListBox1.Items(ListBox1.SelectedIndex))
        ' Starts the selected file with its associated program, but only when no earlier playback
        ' process exists or that process has exited, so one playback runs at a time.
        If PlayProcess Is Nothing OrElse PlayProcess.HasExited Then
            PlayProcess = Process.Start(CStr(ListBox1.Items(ListBox1.SelectedIndex)))
        End If
    End Sub

    Private Sub CmbPrinters_DropDown(sender As Object, e As EventArgs) Handles CmbPrinters.DropDown

    End Sub

    ''' <summary>
    ''' Images up to 600x600 set the label directly. A larger image offers two choices: pick again,
    ''' which jumps back to Label01, or shrink automatically while keeping the aspect ratio.
    ''' </summary>
    Private Sub LLogoFile_DoubleClick(sender As Object, e As EventArgs) Handles LLogoFile.DoubleClick
        FileOpen.Title = "请指定水印图片文件"
        FileOpen.Filter = "图片文件|*.jpg;*.jpeg;*.png;*.gif;*.bmp;*.tif;*.tiff"
        FileOpen.Multiselect = False

Label01:
        FileOpen.FileName = ""
        If FileOpen.ShowDialog = DialogResult.Cancel Then Exit Sub
        Dim LogoPic As Bitmap = Image.FromFile(FileOpen.FileName)
        If LogoPic.Width > 600 Or LogoPic.Height > 600 Then
            ' OkCancel Or AbortRetryIgnore adds up to 3, the Yes/No/Cancel button set, and
            ' Critical Or Question adds up to 48, the exclamation icon. That is why the answers
            ' below are Yes and No. Cancel leaves the logo label unchanged.
            ResultCode = MsgBox("水印图像文件的尺寸不能大于600x600，请跟换或缩小图像之后再重新指定！" & vbNewLine & "是——重新指定新的Logo水印图像文件" & vbNewLine & "否——帮我自动缩小该图像", MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "消息")
            If ResultCode = vbYes Then
                GoTo Label01
            ElseIf ResultCode = vbNo Then
                ' Example: 1200x800 gives ratio 1.5, width min(600, 900) = 600 and height 400;
                ' 800x1200 gives ratio about 0.667, width 400 and height 600.
                Dim DoWD As Single = LogoPic.Width / LogoPic.Height
                Dim NWidth As Int32 = Math.Min(600, 600 * DoWD)
                Dim NHight As Int32 = NWidth / DoWD
                ' The shrunk copy always targets the same fixed PNG path in the application
                ' folder, and that path becomes the logo.
                ZoomPic(FileOpen.FileName, AppPath & "/临时Logo图片文件.png", NWidth, NHight)
                LLogoFile.Text = AppPath & "/临时Logo图片文件.png"
            End If
        Else
            LLogoFile.Text = FileOpen.FileName
        End If

    End Sub

    Private Sub TTextLogo_Validating(sender As Object, e As CancelEventArgs) Handles TTextLogo.Validating
        TTextLogo.Text = TTextLogo.Text.Trim
        If TTextLogo.Text = "" Then
            TTextLogo.Text = TTextLogo.Tag
        End If
    End Sub

    Private Sub PColor_DoubleClick(sender As Object, e As EventArgs) Handles PColor.DoubleClick
        If CD.ShowDialog = DialogResult.Cancel Then Exit Sub
        ' White is refused with a beep, and the previous colour is kept.
        If CD.Color = Color.White Then
            Beep()
        Else
            PColor.BackColor = CD.Color
        End If

    End Sub

    ''' <summary>
    ''' Split uses lowercase x only, so 800X600 is read as a single part and falls back to 880x1280.
    ''' Each side must be 100 to 1920, and an odd value is raised to the next even one, so 1001
    ''' becomes 1002.
    ''' </summary>
    Private Sub TVideoSize_Validating(sender As Object, e As CancelEventArgs) Handles TVideoSize.Validating
        Dim Wid() As String = TVideoSize.Text.Trim.Split("x")
        ' Errors are ignored from here on, so a width that is no number leaves ns at 0, which
        ' becomes 880 below, and a missing height part leaves ns2 at 0, which becomes 1280.
        On Error Resume Next
        Dim ns As Int32 = Wid(0)
        Dim ns2 As Int32 = Wid(1)
        If ns < 100 Or ns > 1920 Then
            ns = 880
        End If
        If ns Mod 2 = 1 Then ns += 1
        If ns2 < 100 Or ns2 > 1920 Then
            ns2 = 1280
        End If
        If ns2 Mod 2 = 1 Then ns2 += 1

        TVideoSize.Text = CType(ns, String) & "x" & CType(ns2, String)
    End Sub

    ''' <summary>
    ''' An empty key restores the default kept in the Tag; otherwise the trimmed text stays.
    ''' </summary>
    Private Sub TPdfSearchKey_Validating(sender As Object, e As CancelEventArgs) Handles TPdfSearchKey.Validating
        TPdfSearchKey.Text = TPdfSearchKey.Text.Trim
        If TPdfSearchKey.Text = "" Then
            TPdfSearchKey.Text = TPdfSearchKey.Tag
            Exit Sub
        End If

    End Sub

    Private Sub CmdDPdf_MouseUp(sender As Object, e As MouseEventArgs) Handles CmdDPdf.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right And CmbDPdfList.Items.Count > 0 Then
            ' OkCancel with DefaultButton2 makes Cancel the default. Only OK clears the list
            ' and resets the counter held in Tag and the caption.
            ResultCode = MsgBox("清空D列表？", MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "消息")
            If ResultCode = vbOK Then

                CmbDPdfList.Items.Clear()
                CmdDPdf.Tag = 0
                CmdDPdf.Text = "+...0"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other pickers here, the previous file name is not cleared before the dialog
    ''' opens.
    ''' </summary>
    Private Sub LPicSY_DoubleClick(sender As Object, e As EventArgs) Handles LPicSY.DoubleClick
        FileOpen.Title = "请添加作为水印图片来源的图片文件"
        FileOpen.Multiselect = False
        FileOpen.Filter = "图片文件|*.jpg;*.jpeg;*.png;*.bmp;*.tif;*.tiff"
        If FileOpen.ShowDialog = DialogResult.Cancel Then Exit Sub
        LPicSY.Text = FileOpen.FileName
    End Sub

    ''' <summary>
    ''' Unlike the other text checks, a non-empty value is kept untrimmed; only blank input is
    ''' replaced by the Tag.
    ''' </summary>
    Private Sub TDelWaterText_Validating(sender As Object, e As CancelEventArgs) Handles TDelWaterText.Validating
        If TDelWaterText.Text.Trim = "" Then
            TDelWaterText.Text = TDelWaterText.Tag
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Hides the preview; it reappears the next time CmbDelPicIndex loads an image successfully.
    ''' </summary>
    Private Sub PicPre_DoubleClick(sender As Object, e As EventArgs) Handles PicPre.DoubleClick
        PicPre.Visible = False
    End Sub

    Private Sub CmbPdfPairedWater_MouseUp(sender As Object, e As MouseEventArgs) Handles CmbPdfPairedWater.MouseUp
        ' Right-click asks before clearing, with No as the default. Middle-click removes the
        ' selected entry without asking; with nothing selected, RemoveAt(-1) throws and the error
        ' is ignored. The add button's caption then shows the remaining count, or no number once
        ' the list is empty.
        If e.Button = Windows.Forms.MouseButtons.Right And CmbPdfPairedWater.Items.Count Then
            ResultCode = MsgBox("清空已添加的配对水印列表？", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "消息")
            If ResultCode = vbYes Then
                CmbPdfPairedWater.Items.Clear()
                CmdWaterAdd.Text = "+..."
            End If
        ElseIf e.Button = Windows.Forms.MouseButtons.Middle And CmbPdfPairedWater.Items.Count Then
            On Error Resume Next
            CmbPdfPairedWater.Items.RemoveAt(CmbPdfPairedWater.SelectedIndex)
            If CmbPdfPairedWater.Items.Count Then
                CmdWaterAdd.Text = "+..." & CType(CmbPdfPairedWater.Items.Count, String)
            Else
                CmdWaterAdd.Text = "+..."
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same confirmation and caption reset as a right-click on the paired list itself.
    ''' </summary>
    Private Sub CmdWaterAdd_MouseUp(sender As Object, e As MouseEventArgs) Handles CmdWaterAdd.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right And CmbPdfPairedWater.Items.Count Then
            ResultCode = MsgBox("清空已添加的配对水印列表？", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "消息")
            If ResultCode = vbYes Then
                CmbPdfPairedWater.Items.Clear()
                CmdWaterAdd.Text = "+..."
            End If
        End If
    End Sub

    ''' <summary>
    ''' Designer-style disposal: the components container is released only on explicit disposal, and
    ''' the base class disposal always runs in Finally, even if that release throws.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
