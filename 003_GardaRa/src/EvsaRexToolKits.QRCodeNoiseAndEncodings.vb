' Reads or writes QR code images, adds random noise to bitmap pixels, crops a region out of an
' image, and guesses a text file's encoding from its leading bytes. The QR routine picks its
' direction from whether an image path is given, and it tries the ThoughtWorks decoder first and
' Aspose only as a fallback. The noise and crop routines can save through the class's
' SaveImageToFile, and both return their result and also hand it back through a ByRef image
' argument. The noise routine disposes the bitmap it was given. The two encoding helpers are
' independent: one defers to a stream overload, and the other inspects at most three bytes itself.
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Text
Imports System.Runtime.InteropServices
Imports ThoughtWorks.QRCode.Codec
Imports ThoughtWorks.QRCode.Codec.Data
Imports Aspose.BarCode.BarCodeRecognition
Partial Public Class EvsaRexToolKits


    ''' <summary>
    ''' 使用实例: dim s1 as string = GenerateRecognizeQRCode("Hey, thanks to all you folks. My experiment with QR Codes went fairly well. ")
    ''' </summary>
    ''' <param name="QRText"></param>
    ''' <param name="W">0表示自适应</param>
    ''' <param name="H">0表示自适应</param>
    ''' <param name="Red">默认黑色红色分量</param>
    ''' <param name="Green">默认黑色绿色分量</param>
    ''' <param name="Blue">默认黑色蓝色分量</param>
    ''' <param name="BRed">默认白色红色分量</param>
    ''' <param name="BGreen">默认白色绿色分量</param>
    ''' <param name="BBlue">默认白色蓝色分量</param>
    ''' <param name="SaveQRAsFile">留空则返回识别串，非空则生成二维码</param>
    ''' <param name="QRImageFile">留空则生成二维码，非空则解析该二维码并返回人可读串</param>
    ''' <returns>返回二维码或者解析的人可读串</returns>
    Public Function GenerateRecognizeQRCode(ByVal QRText As String, Optional ByVal W As Integer = 0,
                                Optional ByVal H As Integer = 0,
                    Optional ByVal Red As Byte = 0, Optional ByVal Green As Byte = 0, Optional ByVal Blue As Byte = 0,
                    Optional ByVal BRed As Byte = 255, Optional ByVal BGreen As Byte = 255, Optional ByVal BBlue As Byte = 255,
                    Optional ByVal SaveQRAsFile As String = "",
                    Optional ByVal QRImageFile As String = "",
                    Optional ByVal AsposeLic As String = "Aspose.Total(202304).lic",
                    Optional ByRef QRType As String = "0-全部，1-微信群，2-QQ群，3-QQ/微信/手机名片，4-公众号，5-网址，6-其他") As String
        ' A non-empty QRImageFile selects decoding, and QRText is then ignored; otherwise QRText
        ' is encoded and written to SaveQRAsFile.
        If QRImageFile <> "" Then
            Dim deQr As New QRCodeDecoder
            Dim QRCode As String
            ' From here every runtime error is skipped and execution resumes at the next
            ' statement, so a failed load or decode leaves QRCode unset rather than throwing.
            On Error Resume Next

            QRCode = deQr.decode(New QRCodeBitmapImage(New Bitmap(QRImageFile)),
            System.Text.Encoding.UTF8)
            ' An empty result, or one holding the U+FFFD replacement character that UTF-8 decoding
            ' emits for invalid byte sequences, sends the image to Aspose instead.
            If QRCode = "" Or QRCode.Contains("�") Then
                Dim QRReader As New Aspose.BarCode.License
                ' A licence name with no colon is treated as relative and prefixed with AppPath,
                ' so "x.lic" becomes AppPath\x.lic while "D:\x.lic" is used as given.
                If AsposeLic.Contains(":") = False Then AsposeLic = AppPath & "\" & AsposeLic
                QRReader.SetLicense(AsposeLic)
                '进行二维码解析识别
                Dim reader As New BarCodeReader(QRImageFile, DecodeType.QR)
                '将解析模式设置为所有模式
                reader.QualitySettings = Aspose.BarCode.BarCodeRecognition.QualitySettings.MaxBarCodes
                For Each result As Aspose.BarCode.BarCodeRecognition.BarCodeResult In reader.ReadBarCodes()
                    ' Each result overwrites QRCode, so when one image holds several codes the
                    ' last one read is returned; when none is found, the first decoder's output
                    ' stays.
                    QRCode = result.CodeText
                Next '读出二维码的问题
            End If
            GenerateRecognizeQRCode = QRCode
        Else
            Dim qrEncoder As New ThoughtWorks.QRCode.Codec.QRCodeEncoder
            ' Each QR module is drawn 3 pixels square.
            qrEncoder.QRCodeScale = 3         '规定二维码的倍数不然会出现一大片空白墙
            qrEncoder.QRCodeVersion = 0       '设置二维码的版本，标识需要放多少信息这里的0忘了什么意思未指定版本
            qrEncoder.QRCodeForegroundColor = Color.FromArgb(255, Red, Green, Blue) '设置二维码颜色这里是黑色
            qrEncoder.QRCodeBackgroundColor = Color.FromArgb(255, BRed, BGreen, BBlue) '设置背景颜色,白色
            ' Level H is the highest QR error-correction level: about 30% of the symbol can be
            ' damaged and still read back, at the cost of a larger symbol.
            qrEncoder.QRCodeErrorCorrect = ThoughtWorks.QRCode.Codec.QRCodeEncoder.ERROR_CORRECTION.H
            Dim imageSource As Bitmap
            imageSource = qrEncoder.Encode(QRText, System.Text.Encoding.UTF8)
            On Error Resume Next
            ' Errors such as an empty or unwritable SaveQRAsFile are skipped, and this branch
            ' assigns no return value, so the caller gets Nothing.
            imageSource.Save(SaveQRAsFile)
            imageSource.Dispose()
            imageSource = Nothing
        End If
    End Function

    ''' <summary>
    ''' Add noise to a picture: Image_Source
    ''' </summary>
    ''' <param name="imageSource"></param>
    ''' <param name="NoiseValue"></param>
    ''' <param name="SourceImage"></param>
    ''' <param name="SaveFile"></param>
    ''' <returns></returns>
    Public Shared Function IamgeAddNoise(ByVal imageSource As String,
                           Optional ByVal NoiseValue As Integer = 5,
                           Optional ByRef SourceImage As Bitmap = Nothing,
                           Optional ByVal SaveFile As String = "") As Bitmap

        Dim bmp As Bitmap
        ' A caller-supplied bitmap takes precedence over the path, and the path is then not
        ' opened.
        If SourceImage IsNot Nothing Then
            bmp = SourceImage
        Else
            bmp = CType(Bitmap.FromFile(imageSource), Bitmap)
        End If

        Dim bmpNew As Bitmap
        Dim bmpdata As BitmapData
        Dim bmpdataNew As BitmapData
        Dim pixel As Byte()
        ' Graphics.FromImage throws on images in an indexed format, such as 8-bit GIFs, and no
        ' error trap is active yet, so such input fails here.
        Using g = Graphics.FromImage(bmp)
            g.PixelOffsetMode = PixelOffsetMode.Half
            g.DrawImage(bmp, Point.Empty)
        End Using
        '亮度处理
        bmpNew = New Bitmap(bmp.Width, bmp.Height, PixelFormat.Format32bppArgb)
        ' Mono's libgdiplus reads 0 DPI where a file gives none and sets no property item on a new bitmap
        ' (PNG gamma, EXIF), so there those steps are skipped.
        On Error Resume Next
        bmpNew.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution)
        For Each p As PropertyItem In bmp.PropertyItems
            bmp.SetPropertyItem(p)
            bmpNew.SetPropertyItem(p)
        Next
        ' Both locks ask for 32bpp ARGB, so GDI+ converts the pixels to 4 bytes per pixel, stored
        ' in blue, green, red, alpha order, whatever the file's own format.
        bmpdata = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
        bmpdataNew = bmpNew.LockBits(New Rectangle(0, 0, bmpNew.Width, bmpNew.Height), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
        ' Stride can include row padding and can be negative for bottom-up data, hence Abs; the
        ' buffer covers every row, padding included.
        ReDim pixel(Math.Abs(bmpdata.Stride) * bmpdata.Height - 1)
        Marshal.Copy(bmpdata.Scan0, pixel, 0, pixel.Length)
        '底图转换为位图
        Dim b_Bmp As New Bitmap(bmp.Width, bmp.Height, PixelFormat.Format32bppArgb)
        b_Bmp.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution)
        Using g = Graphics.FromImage(b_Bmp)
            g.PixelOffsetMode = PixelOffsetMode.Half
            g.DrawImage(b_Bmp, Point.Empty)
        End Using
        '位图转换为字节数组
        Dim b_BmpNew As New Bitmap(b_Bmp.Width, b_Bmp.Height, PixelFormat.Format32bppArgb)
        b_BmpNew.SetResolution(b_Bmp.HorizontalResolution, b_Bmp.VerticalResolution)
        For Each p As PropertyItem In b_Bmp.PropertyItems
            b_Bmp.SetPropertyItem(p)
            b_BmpNew.SetPropertyItem(p)
        Next
        Dim B_bmpdata As BitmapData = b_Bmp.LockBits(New Rectangle(0, 0, b_Bmp.Width, b_Bmp.Height), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
        Dim B_bmpdataNew As BitmapData = b_BmpNew.LockBits(New Rectangle(0, 0, b_BmpNew.Width, b_BmpNew.Height), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
        Dim B_Pixel(Math.Abs(B_bmpdata.Stride) * B_bmpdata.Height - 1) As Byte
        Marshal.Copy(B_bmpdata.Scan0, B_Pixel, 0, B_Pixel.Length)
        ' The second layer holds the noise: 0 to NoiseValue on each byte.
        Dim Rnd As New Random() : For k As Integer = 0 To B_Pixel.Length - 1 : B_Pixel(k) = Rnd.Next(NoiseValue + 1) : Next
        b_Bmp.UnlockBits(B_bmpdata)
        bmp.UnlockBits(bmpdata)
        ' The step comes from the source bitmap's own format, not from the locked 32bpp buffer;
        ' for a 32bpp source it is 4, so bytes 0 to 2 of each pixel (blue, green, red) change and
        ' alpha at byte 3 is left alone.
        Dim lBand As Integer = System.Drawing.Image.GetPixelFormatSize(bmp.PixelFormat) \ 8
        For index = 0 To pixel.Length - 1 Step lBand
            ' Noise is only ever added, so Min caps the sum at 255: a blue byte of 253 with noise
            ' 4 gives 257 and is stored as 255, which brightens the image slightly on average.
            pixel(index) = Math.Max(Math.Min(255, CInt(pixel(index)) + B_Pixel(index)), 0)
            pixel(index + 1) = Math.Max(Math.Min(255, CInt(pixel(index + 1)) + B_Pixel(index + 1)), 0)
            On Error Resume Next
            pixel(index + 2) = Math.Max(Math.Min(255, CInt(pixel(index + 2)) + B_Pixel(index + 2)), 0)
        Next
        Marshal.Copy(pixel, 0, bmpdataNew.Scan0, pixel.Length)
        bmpNew.UnlockBits(bmpdataNew)
        If SaveFile <> "" Then Call New EvsaRexToolKits().SaveImageToFile(bmpNew, SaveFile, 80, True, False, False, False, False)

        ' The input bitmap is disposed below even when it was the caller's SourceImage, so the
        ' caller's variable is repointed to the new bitmap first; any other reference to the old
        ' bitmap is dead afterwards.
        SourceImage = bmpNew
        bmp.Dispose()
        bmp = Nothing

        IamgeAddNoise = bmpNew
    End Function

    ''' <summary>
    ''' 剪裁图片,Src为空的时候，会检测sfile
    ''' </summary>
    ''' <param name="sFile">Src为空有效，是图片路径</param>
    ''' <param name="x">目标图片的起始Left</param>
    ''' <param name="y">目标图片的起始Top</param>
    ''' <param name="w">目标图片的宽</param>
    ''' <param name="h">目标图片的高</param>
    ''' <param name="SrcImage">原图或者原画布</param>
    ''' <param name="ResizeW">原画布到成品图处理时的微缩后宽，0表示默认不微缩</param>
    ''' <param name="ResizeH">原画布到成品图处理时的微缩后的高，0表示默认不微缩</param>
    ''' <param name="SaveToFile">留空则不保存，否则要保存的话给出一个本地路径，比如d:\位图.jpg</param>
    ''' <param name="ResizedToOriginalWH">是否缩小到原始大小，默认为否</param>
    ''' <param name="Quality">保存图片时的质量取值，1~100，默认为80</param>
    ''' <param name="ToGray">是否转换为灰度图，默认为否</param>
    ''' <param name="NoTip">是否关闭所有提示和询问，默认为否：真的话不提示！</param>
    ''' <param name="OverWr">覆盖同名文件，默认为否</param>
    ''' <returns>返回剪裁区域的位图</returns>
    Public Function CropImage(ByVal sFile As String, x As Integer, y As Integer, w As Integer, h As Integer,
                             Optional ByRef SrcImage As Image = Nothing,
    Optional ByVal ResizeW As Integer = 0,
    Optional ByVal ResizeH As Integer = 0,
    Optional ByVal SaveToFile As String = "",
    Optional ByVal ResizedToOriginalWH As Boolean = False,
    Optional ByVal Quality As Integer = 80,
    Optional ByVal ToGray As Boolean = False,
    Optional ByRef NoTip As Boolean = False,
    Optional ByVal OverWr As Boolean = False,
    Optional ByVal DisposeImg As Boolean = True) As Bitmap
        ' A caller-supplied image wins over the path; the file is loaded only when the path is
        ' non-empty and no image was passed.
        If sFile <> "" And SrcImage Is Nothing Then SrcImage = Image.FromFile(sFile)
        Dim asImg As Bitmap
        ' The source size is kept for the optional resize back to it below.
        Dim Wchange As Integer = SrcImage.Width
        Dim Hchange As Integer = SrcImage.Height

        Dim IsSave As Boolean
        Dim newImg As New Bitmap(w, h, PixelFormat.Format32bppArgb)
        Using g As Graphics = Graphics.FromImage(newImg)
            ' The source and destination rectangles have the same size, so this is a 1:1 pixel
            ' copy: x=10, y=20, w=100, h=50 copies source columns 10 to 109 and rows 20 to 69 to
            ' columns 0 to 99 and rows 0 to 49, and any part outside the source stays transparent.
            g.DrawImage(SrcImage, New Rectangle(0, 0, w, h), New Rectangle(x, y, w, h), GraphicsUnit.Pixel)
            ' The crop goes to ZoomImg with the source's original width and height, and newImg is
            ' replaced by the result.
            If ResizedToOriginalWH Then newImg = ZoomImg("", Wchange, Hchange, 1, 255, newImg, "", False, 80, False, False, False, False)
            If SaveToFile <> "" Then
                SaveImageToFile(newImg, SaveToFile, Quality, NoTip, ToGray, IsSave, OverWr, True)
            End If
        End Using
        ' The clone, not newImg, survives the Dispose below and becomes the caller's SrcImage
        ' through the ByRef parameter, replacing the image passed in, which is not disposed here.
        SrcImage = CType(newImg.Clone, Image)
        newImg.Dispose()
        newImg = Nothing
        ' With the default DisposeImg the clone is freed, asImg stays Nothing and the function
        ' returns Nothing, so a saved file is the only output; pass False to get the bitmap back.
        If DisposeImg Then
            SrcImage.Dispose()
            SrcImage = Nothing
        Else
            asImg = CType(SrcImage, Bitmap)
        End If
        Return asImg
    End Function

    Public Shared Function GetEncoding(ByVal Filename As String) As System.Text.Encoding
        Dim fs As New FileStream(Filename, FileMode.Open, FileAccess.Read)
        ' The stream overload of the same name does the detection; this wrapper only opens the
        ' file read-only and closes it afterwards.
        GetEncoding = GetEncoding(fs)
        fs.Close()
    End Function

    Public Function GetTxtEncoding(ByVal Filename As String) As String
        Dim fs As New FileStream(Filename, FileMode.Open, FileAccess.Read)
        Dim r As New BinaryReader(fs, Encoding.Default)
        ' ReadBytes returns fewer than 3 bytes for a short file and an empty array for an empty
        ' one; the reader's encoding plays no part, because only raw bytes are read.
        Dim sign() As Byte = r.ReadBytes(3)
        r.Close()
        fs.Close()
        fs.Dispose()
        fs = Nothing
        r.Dispose()
        r = Nothing
        ' Only byte-order marks are detected: FE FF is big-endian UTF-16, FF FE is little-endian
        ' UTF-16, and EF BB BF is UTF-8. Any first byte below 239 reports Ansi, so UTF-8 without a
        ' mark reports Ansi, and so does a file too short to hold a mark.
        If sign.Length < 2 OrElse sign(0) < 239 Then
            Return "Ansi"
        Else
            If sign(0) = 254 AndAlso sign(1) = 255 Then Return "BigUnicode"
            If sign(0) = 255 AndAlso sign(1) = 254 Then Return "Unicode"
            ' Any other first byte of 239 or more lands here without the rest of the mark being
            ' checked, so EF BB BF and also F0 41 both report Utf8.
            Return "Utf8"
        End If
    End Function

End Class
