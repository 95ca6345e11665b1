' Draws one image over another and saves images to disk, sending paths with a JPEG extension
' through a JPEG encoder with a set quality. OverlayImgs draws the overlay onto the background's
' Graphics at (x, y), optionally zoomed and alpha-scaled, then hands the background to
' SaveImageToFile when a save path is given. SaveImageToFile sends JPEG paths to CompressImage and
' saves others itself; with OverWrite both write a staging copy in AppPath, copy it over the
' target and reload the image from the target, replacing the caller's ByRef image. Most errors are
' swallowed by On Error Resume Next, and a disk-full error starts a retry loop. The MyImg field is
' shared: OverlayImgs stores a clone of its result there, and both methods dispose it when
' DisposeImageObj is set.
Imports System.IO.Path
Imports System.Drawing.Imaging

Partial Public Class EvsaRexToolKits

    ''' <summary>
    ''' x and y place the overlay's top-left corner; w and h matter only with ZoomFor, as ZoomImg's
    ''' target size.
    ''' </summary>
    Private Function OverlayImgs(ByVal BackFile As String, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer, ByVal ForPic As String, Optional ByRef BackgroundImg As Bitmap = Nothing, Optional OverlayImg As Bitmap = Nothing, Optional JpegQuality As Integer = 80, Optional SavePath As String = "", Optional ZoomFor As Boolean = False, Optional Opacity As Single = 1.0F, Optional ByRef NoTip As Boolean = False, Optional ToGray As Boolean = False, Optional OverWrite As Boolean = False, Optional DisposeImageObj As Boolean = False, Optional ByRef Suc As Boolean = False, Optional OpacityValue As String = "0-1") As Bitmap '水印叠加
        Suc = False
        Dim bgg As Graphics, ff As Image, zone As Rectangle
        zone.X = x
        zone.Y = y
        zone.Width = w
        zone.Height = h

        If BackgroundImg IsNot Nothing Then
            ' If no Graphics can be made from the passed bitmap, the error is swallowed and
            ' BackFile is loaded into BackgroundImg in its place, which the caller then sees
            ' through ByRef.
            On Error Resume Next
            bgg = Graphics.FromImage(BackgroundImg)
            If Err.Number Then
                BackgroundImg = Image.FromFile(BackFile)
                bgg = Graphics.FromImage(BackgroundImg)
            End If
        ElseIf BackFile <> "" Then
            ff = Image.FromFile(BackFile)
            bgg = Graphics.FromImage(ff)
        End If

        If OverlayImg IsNot Nothing Then
            ff = OverlayImg
        Else
            ff = Image.FromFile(ForPic)
        End If
        If ZoomFor = True Then
            ff = ZoomImg(ForPic, zone.Width, zone.Height, 1, 255, ff, "", True, JpegQuality, ToGray, Suc, OverWrite)
        End If
        ' Both 1.0 and 255 count as fully opaque and take the plain draw; otherwise Opacity
        ' becomes the colour matrix's alpha factor, so 0.5 halves every overlay pixel's alpha.
        If Opacity <> 1.0 And Opacity / 255 <> 1.0 Then
            Dim img_a As ImageAttributes = New ImageAttributes()
            Dim Img_Cm As ColorMatrix = New ColorMatrix()
            Img_Cm.Matrix33 = Opacity
            img_a.SetColorMatrix(Img_Cm, ColorMatrixFlag.Default, ColorAdjustType.Bitmap)
            ' libgdiplus blends a 24-bit picture through the colour matrix over black, so it is drawn as 32-bit ARGB.
            If ff.PixelFormat <> PixelFormat.Format32bppArgb Then ff = New Bitmap(ff)
            ' The destination rectangle has the overlay's own size, so this draw does not scale
            ' it.
            bgg.DrawImage(ff, New Rectangle(zone.X, zone.Y, ff.Width, ff.Height), 0, 0, ff.Width, ff.Height,
                          GraphicsUnit.Pixel, img_a)
        Else
            bgg.DrawImage(ff, zone.X, zone.Y)
        End If

        If SavePath <> "" Then '保存
            ' A local is passed because SaveImageToFile may replace the image it gets ByRef with
            ' one reloaded from the saved file, and BackgroundImg must follow that replacement.
            Dim Imagex As Image = BackgroundImg
            SaveImageToFile(Imagex, SavePath, JpegQuality, NoTip, ToGray, Suc, OverWrite, DisposeImageObj)
            BackgroundImg = Imagex
        End If
        ' With DisposeImageObj set no return value is assigned, so the function returns Nothing.
        If DisposeImageObj Then
            On Error Resume Next
            BackgroundImg.Dispose()
            BackgroundImg = Nothing
            On Error Resume Next
            MyImg.Dispose()
            MyImg = Nothing

            On Error Resume Next
            ff.Dispose()
            ff = Nothing
        Else
            On Error Resume Next
            MyImg = BackgroundImg.Clone
            Return BackgroundImg
        End If
    End Function

    Private Function SaveImageToFile(ByRef Image As System.Drawing.Image, ByVal SavePath As String, Optional JpgQuality As Integer = 80, Optional ByRef NoTip As Boolean = False, Optional ToGray As Boolean = False, Optional ByRef Suc As Boolean = False, Optional OverWrite As Boolean = False, Optional DisposeImageObj As Boolean = True) As Boolean '保存图片
        Suc = False
        If AppPath = "" Then AppPath = GetDirectoryName(Windows.Forms.Application.ExecutablePath)
        ' AppTmp is a same-named staging file in the program folder; lef, the save folder's first
        ' character, is what the disk-full report is given.
        Dim AppTmp As String = AppPath & "/" & GetFileName(SavePath), lef As String = GetDirectoryName(SavePath).Substring(0, 1)
        Dim ext As String = GetExtension(SavePath).ToLower()
        ' Any extension containing "jp", such as .jpg or .jpeg, goes to the JPEG encoder.
        Dim jpgs As Boolean = ext.Contains("jp")
        Do
            If jpgs Then
                On Error Resume Next
                CompressImage("", SavePath, Image, JpgQuality, ToGray, NoTip, Suc, OverWrite)
            Else
                If OverWrite Then
                    On Error Resume Next
                    ' The image is saved to the staging copy and disposed before the copy, which
                    ' lets SavePath be the file the image was loaded from, since GDI+ keeps that
                    ' file locked while the image lives.
                    Image.Save(AppTmp)
                    Image.Dispose()
                    Image = Nothing
                    If GetFullPath(AppTmp) <> GetFullPath(SavePath) Then FileCopy(AppTmp, SavePath)
                    If GetFullPath(AppTmp) <> GetFullPath(SavePath) Then Kill(AppTmp)
                    If Err.Number = 0 And ToGray = True Then
                        On Error Resume Next
                        BmpToJpg(SavePath, SavePath, JpgQuality, ToGray)
                    End If
                    ' The caller keeps the image: it gets it reloaded from the saved file.
                    Image = New Bitmap(SavePath)
                Else
                    On Error Resume Next
                    Image.Save(SavePath)
                    If Err.Number = 0 And ToGray = True And Not ext.Contains("gif") Then
                        On Error Resume Next
                        BmpToJpg(SavePath, SavePath, JpgQuality, ToGray)
                    End If
                End If
            End If
            ' Error 61 is Visual Basic's disk-full error: the report is shown and the save retried
            ' until the report returns True or NoTip becomes True.
            If Err.Number = 61 And Not NoTip Then
                If ShowDiskFullReport(lef, NoTip) Then Exit Do
            End If
        Loop While Err.Number = 61 And Not NoTip

        ' Suc is False only when the last error is disk-full; any other error, or none, gives
        ' True.
        Suc = Err.Number = 0 Or Not (Err.Number = 61)
        ' DisposeImageObj disposes the MyImg field only: GardaRa's callers (CropImage, RotateImageForCrop,
        ' MySetGetImgBit) go on using the image they passed.
        If DisposeImageObj Then
            On Error Resume Next
            MyImg.Dispose()
            MyImg = Nothing
        End If
        Return Suc
    End Function

    Private Function CompressImage(ByVal InputPic As String, ByVal SavePath As String, Optional ByRef FromImage As Image = Nothing, Optional ByVal Quality As Integer = 80, Optional ByVal ToGray As Boolean = False, Optional ByRef NoTip As Boolean = False, Optional ByRef Suc As Boolean = False, Optional OverWrite As Boolean = False) As Boolean
        '按指定品质(0-100，最差-最好)将图片保存为JPEG
        If AppPath = "" Then AppPath = GetDirectoryName(Windows.Forms.Application.ExecutablePath)
        Dim AppTmp As String = AppPath & "/" & GetFileName(SavePath)
        Suc = False
        Dim jgpEncoder As System.Drawing.Imaging.ImageCodecInfo() = System.Drawing.Imaging.ImageCodecInfo.GetImageEncoders()
        Dim jpgEncoderInfo As System.Drawing.Imaging.ImageCodecInfo = Nothing
        Dim Params As New System.Drawing.Imaging.EncoderParameters
        If InputPic <> "" Then FromImage = Bitmap.FromFile(InputPic)
        If FromImage Is Nothing Then Return False
        Dim Q As Long = CLng(Quality)
        If Q < 0 Then Q = 0
        If Q > 100 Then Q = 100
        Try

            ' When several encoders report image/jpeg, the last one found is used.
            For Each jpgEncoder As System.Drawing.Imaging.ImageCodecInfo In jgpEncoder
                If jpgEncoder.MimeType = "image/jpeg" Then
                    jpgEncoderInfo = jpgEncoder
                End If

            Next
            Params.Param(0) = New System.Drawing.Imaging.EncoderParameter(Imaging.Encoder.Quality, CLng(Quality))
            If OverWrite Then
                FromImage.Save(AppTmp, jpgEncoderInfo, Params)
                ' The Exif is written before the image is disposed, because its property items are
                ' read from the image.
                WriteJpegExif(FromImage.PropertyItems, AppTmp)
                FromImage.Dispose()
                FromImage = Nothing
                If GetFullPath(AppTmp) <> GetFullPath(SavePath) Then FileCopy(AppTmp, SavePath)
                ' The caller's ByRef image is replaced by one loaded from the finished file.
                FromImage = Bitmap.FromFile(SavePath)
                If GetFullPath(AppTmp) <> GetFullPath(SavePath) Then Kill(AppTmp)
            Else
                FromImage.Save(SavePath, jpgEncoderInfo, Params)
                WriteJpegExif(FromImage.PropertyItems, SavePath)
            End If
            If ToGray = True Then BmpToJpg(SavePath, SavePath, Quality, True)
            Suc = True
            Return True
        Catch
            Return False
        End Try
    End Function '压缩图片
End Class
