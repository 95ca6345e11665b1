' Image utilities that draw text on pictures, read and write resolution and pixel values, pull
' pages out of GIF and TIFF files, rotate and crop pictures, and build multi-page TIFFs. Most
' methods take either a file path or an already loaded bitmap passed ByRef. They return the result
' and usually also store it in the shared MyImg member. Long loops report progress by writing
' "done/total" into ProgInfos and calling Application.DoEvents, so the window keeps repainting.
' Rotation goes through ImageRotate, which picks one of four quadrant helpers; RotateImageForCrop
' wraps it and maps a crop rectangle onto the enlarged canvas. CreateTiffFromFold uses
' GetTiffFrames and GetSaveCurrentTifFrame to copy an existing TIFF's pages before adding a
' folder's pictures.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Windows.Forms

Partial Public Class EvsaRexToolKits

    ''' <summary>
    ''' Only the four rotation helpers use this constant, to turn degrees into radians for both the
    ''' canvas size and the shift applied before drawing.
    ''' </summary>
    Private Const PI As Single = 3.14159

    '***************************************************************
    '名称：MulSpreadPrintText
    '作用：在整张图片上平铺文字水印
    '时间：2019-09-06
    '**************************************************************
    Function MulSpreadPrintText(ByVal BackFile As String, PrntText As String, ByVal x As Integer, ByVal y As Integer, ByVal FontName As String, ByVal FontSize As Integer, ByVal Red As Integer, ByVal Green As Integer, ByVal Blue As Integer, ByVal Alpha As Integer, ByVal IsCutOut As Boolean, ByVal FontBold As Boolean, ByVal FontItalic As Boolean, ByVal FontUnderline As Boolean, ByVal FontStrikethru As Boolean, ByVal FontBorderWidth As Integer, ByVal BoardRed As Integer, ByVal BoardGreen As Integer, ByVal BoardBlue As Integer, ByVal BoardAlpha As Integer, ByVal AddBackColor As Boolean, ByVal BackColorAlpha As Integer, ByVal BRed As Integer, ByVal BGreen As Integer, ByVal BBlue As Integer, ByVal RotateAngle As Single, Optional ByRef BackImg As Bitmap = Nothing, Optional ByRef NoTip As Boolean = True, Optional ByVal SavePath As String = "", Optional ByVal ZimuCenter As Boolean = False, Optional ByVal IsKLOkText As Boolean = False, Optional ByVal SpreadMulWater As Boolean = False, Optional ByVal AlphaValue As String = "0-255", Optional ByVal AngleTip As String = "正值顺时针，负值逆时针", Optional ByVal JpegQuality As Integer = 80, Optional ByVal ToGray As Boolean = False) As Bitmap
        ' A caller that already holds the picture passes it in BackImg, and BackFile is then not
        ' read; every tile is drawn into this same bitmap.
        If BackImg Is Nothing Then
            BackImg = Bitmap.FromFile(BackFile)
        End If
        ' R, not Alpha, is what each PrintText call receives, so the raised minimum applies to
        ' every tile.
        Dim R As Single
        R = Alpha
        If R < 15 Then   '防止WaterMarkAlpha太小看不清楚
            R = 15
        End If
        Dim PicWidth As Integer = BackImg.Width
        Dim PicHeight As Integer = BackImg.Height
        Dim GS As Graphics
        GS = Graphics.FromImage(BackImg)

        Dim FStyle As FontStyle
        FStyle = New FontStyle
        ' Measuring always uses a bold font, whatever FontBold says, so the tile pitch is that of
        ' bold text even when the tiles are drawn regular.
        FStyle = FStyle Or FontStyle.Bold
        Dim FT As New Font(FontName, FontSize, FStyle)
        Dim FontSiz As SizeF
        FontSiz = GS.MeasureString(PrntText, FT)
        '先设置一个较大的行列值
        Dim PerWidth As Integer
        ' Assigning the Single size to an Integer rounds it, so a text 199.6 pixels wide steps by
        ' 200.
        PerWidth = FontSiz.Width  '一个字体的长度
        Dim PerHeight As Integer
        PerHeight = FontSiz.Height
        Dim ProgCount As Integer
        Dim PerLine As Integer
        ' PerLine is only the denominator of the progress text, rows times columns: 600/50 *
        ' 800/200 + 0.5 = 48.5, which Math.Round takes to the even 48.
        PerLine = Math.Round(PicHeight / PerHeight * (PicWidth / PerWidth) + 0.5, 0)

        Dim PerRow As Integer
        PerRow = ((PicHeight / PerHeight))
        Dim PerCol As Integer
        Dim i, j As Integer
        ' Both loops run to their bound inclusive, so one extra row and column are drawn, partly
        ' past the edge: an 800x600 picture with a 200x50 text gets 13 rows of 5 tiles.
        For i = 0 To PerRow
            ' Every row restarts at the left edge, so the x argument is overwritten; y is the top
            ' of the first row and grows by PerHeight per row.
            x = 0
            PerCol = PicWidth / PerWidth
            For j = 0 To PerCol
                ' PrintText gets an empty BackFile and the bitmap itself, and its result replaces
                ' BackImg, so each tile is drawn over the previous ones.
                BackImg = PrintText("", PrntText, x, y, FontName, FontSize, Red, Green, Blue, R, IsCutOut, FontBold, FontItalic, FontUnderline, FontStrikethru, FontBorderWidth, BoardRed, BoardGreen, BoardBlue, BoardAlpha, AddBackColor, BackColorAlpha, BRed, BGreen, BBlue, RotateAngle, BackImg, True, "", False, False, False, "0-255", "正值顺时针，负值逆时针", 80, False)
                ProgCount += 1
                Console.WriteLine(ProgCount & "/" & PerLine)
                ProgInfos = ProgCount & "/" & PerLine
                ' DoEvents lets the window repaint and show ProgInfos between tiles; UI event
                ' handlers can run here while the picture is half tiled.
                Application.DoEvents()
                x += PerWidth
            Next
            y += PerHeight
        Next

        ' MyImg refers to the same bitmap, so when SavePath is given it is disposed below along
        ' with BackImg, and the function returns Nothing.
        MyImg = BackImg
        If SavePath <> "" Then
            SaveImageToFile(BackImg, SavePath, JpegQuality, NoTip, False, False, False, True)
            ' From here on errors are ignored, so a failed dispose does not stop the function.
            On Error Resume Next
            BackImg.Dispose()
            BackImg = Nothing
        Else
            Return BackImg
        End If
    End Function
    ''' <summary>
    ''' Draws one block of text, with the brush alpha set to Opacity, into a rectangle at x,y. The
    ''' picture is loaded from BackFile or, when BackFile is empty, is BackImg itself.
    ''' </summary>
    Function PrintOpacityText(ByVal BackFile As String, ByVal PrintText As String, ByVal x As Integer, ByVal y As Integer, ByVal Fontname As String, ByVal FontSize As Integer, ByVal FontRed As Byte, ByVal FontGreen As Byte, ByVal FontBlue As Byte, ByVal FontBold As Boolean, ByVal FontItalic As Boolean, ByVal FontUnderLine As Boolean, ByVal FontStrikethru As Boolean, ByRef TW As Long, ByRef TH As Long, Optional ByVal Opacity As Integer = 255, Optional ByVal SavePath As String = "", Optional ByRef BackImg As Bitmap = Nothing, Optional ByRef NoTip As Boolean = True, Optional ByVal OpacityValue As String = "0-255", Optional ByVal JpegQuality As Integer = 80, Optional ByVal ToGray As Boolean = False) As Bitmap
        'Fontname: 字体名称
        'FontSize: 字体大小
        'FontRed: 字体红色强度
        'FontGreen: 字体绿色强度
        'FontBlue: 字体蓝色强度
        'FontBold: 是否字体加粗
        'FontItalic: 是否字体变斜体
        'FontUnderLine: 是否为字体加下划线
        'FontStrikethru: 是否前景文字加横删除线
        'TW: 写入的文本的宽度
        'TH: 写入的文本的高度
        'Opacity: 文字透明度
        'SavePath: 保存路径
        'BackImg: 写入目标图片
        'NoTip: 是否不显示提示
        '***************************************************
        Dim TextAlpha As Integer = Opacity
        Dim Txt As String = PrintText
        ' Each flag adds its own style bit, so bold with underline yields Bold Or Underline.
        Dim fs As FontStyle = FontStyle.Regular
        If FontBold = True Then
            fs = fs Or FontStyle.Bold
        End If
        If FontItalic = True Then
            fs = fs Or FontStyle.Italic
        End If
        If FontUnderLine = True Then
            fs = fs Or FontStyle.Underline
        End If
        If FontStrikethru = True Then
            fs = fs Or FontStyle.Strikeout
        End If

        Dim F As New Font(New System.Drawing.FontFamily(Fontname), FontSize, fs)
        Dim B As New SolidBrush(System.Drawing.Color.FromArgb(TextAlpha, FontRed, FontGreen, FontBlue)) '设置写入文本的颜色
        Dim Pic As Bitmap
        ' When BackFile is given, the caller's BackImg is not drawn on; at the end it is replaced
        ' by a copy of the loaded picture.
        If BackFile <> "" Then
            Pic = Bitmap.FromFile(BackFile)
        Else
            Pic = BackImg
        End If

        ' Only a zero width triggers measuring. TW and TH are ByRef, so a caller that reuses the
        ' same variables keeps the first text's size unless it resets TW to 0.
        If TW = 0 Then
            ' Measured on a copy of Pic, which GetTextSize disposes: BackFile is "" when the picture comes as BackImg.
            Call GetTextSize(BackFile, Txt, Fontname, FontSize, FontBold, FontItalic, FontUnderLine, FontStrikethru, TW, TH, Pic.Clone)
            '如果设置的文字宽度大于赤边
            If Pic.Width - x < TW Then
                ' The box is clipped to what remains of the picture: with a width of 500, x at 400
                ' and a 150-wide text, TW becomes 100.
                TW = Pic.Width - x
            End If
            If Pic.Height - y < TH Then
                TH = Pic.Height - y
            End If
        End If
        Dim g As Graphics = Graphics.FromImage(Pic)
        g.CompositingQuality = Drawing2D.CompositingQuality.GammaCorrected '高质量设置
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        ' Drawing into a RectangleF rather than at a point makes text wider than TW wrap onto
        ' further lines, and anything beyond TH is cut off.
        g.DrawString(Txt, F, B, New RectangleF(x, y, TW, TH))
        '写文本 
        g.Dispose()

        If SavePath <> "" Then
            SaveImageToFile(Pic, SavePath, JpegQuality, NoTip, ToGray, False, False, False)
        End If
        ' MyImg and BackImg each get their own clone, so later drawing on the returned Pic does
        ' not change them.
        MyImg = Pic.Clone
        BackImg = Pic.Clone
        Return Pic
    End Function
    ''' <summary>
    ''' Counts frames along the picture's first frame dimension (time for an animated GIF); a count
    ''' of 0 is reported as 1, so callers can always start from frame 0.
    ''' </summary>
    Function GetGifFrames(ByVal GifFile As String) As Integer
        Dim B1 As Bitmap
        Dim mCount As Integer
        B1 = Bitmap.FromFile(GifFile)
        Dim objDimension As New FrameDimension(B1.FrameDimensionsList(0))
        mCount = B1.GetFrameCount(objDimension)
        B1.Dispose()
        B1 = Nothing
        If mCount = 0 Then mCount = 1
        Return mCount
    End Function
    ''' <summary>
    ''' The Single resolutions are rounded into Integers, e.g. 72.5 becomes 72 under VB's
    ''' round-half-to-even; a load failure throws, so the result is True whenever the method
    ''' returns.
    ''' </summary>
    Function GetImageDPI(ByVal ImageFile As String, ByRef XDPI As Integer, ByRef YDPI As Integer) As Boolean
        Dim B1 As Bitmap
        B1 = Bitmap.FromFile(ImageFile)
        XDPI = B1.HorizontalResolution
        YDPI = B1.VerticalResolution
        B1.Dispose()
        B1 = Nothing
        Return True
    End Function
    ''' <summary>
    ''' Returns True only if nothing failed from the save onward; a missing or unreadable file still
    ''' throws from the read, before error trapping starts.
    ''' </summary>
    Function SetImageDPI(ByVal ImageFile As String, ByRef XDPI As Integer, ByRef YDPI As Integer) As Boolean
        Dim B1 As Bitmap
        ' Loaded from a copy in memory, so the file itself is free to be saved over.
        B1 = Bitmap.FromStream(New IO.MemoryStream(IO.File.ReadAllBytes(ImageFile)))
        ' The new resolution lives only on the in-memory bitmap until one of the save branches
        ' below writes it to the file.
        B1.SetResolution(XDPI, YDPI)
        On Error Resume Next
        ' libgdiplus writes no resolution: a TIFF is written by SaveTiffPage (LZW, as GDI+ saves it), and a JPEG's
        ' or PNG's resolution is put into the saved file.
        If B1.RawFormat.Equals(ImageFormat.Tiff) Then
            SaveTiffPage(B1, B1, 1, ImageFile)
        Else
            B1.Save(ImageFile)
            WriteImageDpi(ImageFile, XDPI, YDPI)
        End If
        ' An error raised by either save branch leaves a nonzero Err.Number, which makes the
        ' result False.
        SetImageDPI = Err.Number = 0
        B1.Dispose()
        B1 = Nothing
    End Function
    ''' <summary>
    ''' The alpha channel is dropped. Coordinates outside the picture make GetPixel throw, so True
    ''' means the read succeeded.
    ''' </summary>
    Function GetImagePixel(ByVal ImageFile As String, ByVal x As Integer, ByVal y As Integer, ByRef R As Integer, ByRef G As Integer, ByRef B As Integer) As Boolean
        Dim B1 As Bitmap
        B1 = Bitmap.FromFile(ImageFile)
        Dim C1 As System.Drawing.Color
        C1 = B1.GetPixel(x, y)
        R = C1.R
        G = C1.G
        B = C1.B
        B1.Dispose()
        B1 = Nothing
        Return True
    End Function
    ''' <summary>
    ''' Same count as GetGifFrames; for a TIFF the first dimension is its pages, and 0 is again
    ''' reported as 1.
    ''' </summary>
    Function GetTiffFrames(ByVal TifFile As String) As Integer
        Dim B1 As Bitmap
        Dim mCount As Integer
        B1 = Bitmap.FromFile(TifFile)
        Dim objDimension As New FrameDimension(B1.FrameDimensionsList(0))
        mCount = B1.GetFrameCount(objDimension)
        B1.Dispose()
        B1 = Nothing
        If mCount = 0 Then mCount = 1
        Return mCount
    End Function
    ''' <summary>
    ''' Returns one page of a multi-page picture as a new bitmap, which is also set into CurrentImg,
    ''' and saves it if asked. With ExtractAll it saves every page as a separate file and returns
    ''' the first page.
    ''' </summary>
    Function GetSaveCurrentTifFrame(ByVal TifFile As String, ByVal Index As Integer, ByVal SavePath As String, ByVal SaveFile As String, ByRef FrmCount As Integer, Optional ByVal ExtractAll As Boolean = False, Optional ByRef CurrentImg As Image = Nothing, Optional Ext As String = "jpg", Optional ByVal JpegQuality As Integer = 80, Optional ByRef NoTip As Boolean = True, Optional ByVal ToGray As Boolean = False) As Bitmap
        Dim tif As Bitmap
        Dim DrvName, FileName As String
        Dim m_Img As Image
        Dim W, H, FrameCount As Integer
        Dim SaveDir As String
        '取得宽、高 
        m_Img = Image.FromFile(TifFile)
        W = m_Img.Width
        H = m_Img.Height
        ' From here on errors are skipped, so an empty SavePath failing in Substring below does
        ' not stop the call.
        On Error Resume Next
        ' A nonzero FrmCount from the caller is used instead of recounting, so a loop such as
        ' CreateTiffFromFold counts only once. FrmCount is written back, so a first call with 0
        ' returns the count.
        If FrmCount = 0 Then
            FrameCount = m_Img.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page)
        Else
            FrameCount = FrmCount
        End If
        ' An index past the end falls back to the last page, e.g. 7 on a 3-page file selects page
        ' 2; negative indexes are not adjusted.
        If Index >= FrameCount Then Index = FrameCount - 1
        FrmCount = FrameCount
        DrvName = SavePath.Substring(0, 1)
        '取得生成小图的文件名 
        FileName = System.IO.Path.GetFileNameWithoutExtension(TifFile)
        If SaveFile <> "" Then
            FileName = SaveFile
        End If
        Dim Kz As String
        Kz = System.IO.Path.GetExtension(SavePath)
        ' A SavePath without an extension is taken as a folder, one with an extension as a file
        ' whose folder is used. With SavePath D:/out, file scan.tif and Ext jpg, ExtractAll writes
        ' D:/out/scan-0.jpg, scan-1.jpg and so on.
        If Kz = "" Then
            SaveDir = SavePath
        Else
            SaveDir = System.IO.Path.GetDirectoryName(SavePath)
        End If
        '不完整多页图片处理模式
        If ExtractAll Then
            Dim TifData() As Byte
            Dim originalTifImg As Bitmap   '容易出现不完整多页图片
            Dim timeDimension As FrameDimension
            Dim frameCount1 As Integer
            Dim j As Integer
            Dim tempImg As Bitmap
            ' The whole file is read into memory and decoded from there, and the page count taken
            ' from that decode replaces any count passed in.
            TifData = File.ReadAllBytes(TifFile)
            originalTifImg = Bitmap.FromStream(New MemoryStream(TifData))
            timeDimension = New FrameDimension(originalTifImg.FrameDimensionsList(0))
            FrmCount = originalTifImg.GetFrameCount(timeDimension)
            frameCount1 = FrmCount - 1
            For j = 0 To frameCount1
                originalTifImg.SelectActiveFrame(timeDimension, j)
                ' Each page is redrawn onto a fresh bitmap of the same size, so each saved file
                ' holds that page alone; Index is ignored in this mode.
                tempImg = New Bitmap(originalTifImg.Width, originalTifImg.Height)
                Dim g As Graphics = Graphics.FromImage(tempImg)
                g.DrawImage(originalTifImg, New Rectangle(0, 0, originalTifImg.Width, originalTifImg.Height))
                ' Only page 0 is handed back, through CurrentImg and the return value.
                If j = 0 Then CurrentImg = tempImg.Clone
                SaveImageToFile(tempImg, SaveDir & "/" & FileName & "-" & j & "." & Ext, JpegQuality, NoTip, ToGray, False, False, False)
                ' The total shown is FrameCount from the first decode, which can differ from the
                ' FrmCount recounted above.
                ProgInfos = j + 1 & "/" & FrameCount
                Application.DoEvents()
            Next
        Else
            Dim objDimension As New FrameDimension(m_Img.FrameDimensionsList(0))
            m_Img.SelectActiveFrame(objDimension, Index)
            ' A copy of the selected page alone: libgdiplus clones and saves every page of the file.
            CurrentImg = New Bitmap(m_Img)
            If SavePath <> "" Then
                SaveImageToFile(CurrentImg, SavePath, JpegQuality, NoTip, ToGray, False, False, False)
            End If
            tif = m_Img.GetThumbnailImage(m_Img.Width, m_Img.Height, Nothing, Nothing)
        End If
        m_Img.Dispose()
        m_Img = Nothing
        ' The returned bitmap and CurrentImg are the same object, so disposing one disposes both.
        tif = CurrentImg
        Return tif
    End Function
    ''' <summary>
    ''' Rotates the picture, then crops a rectangle given in the unrotated picture's pixels. The
    ''' rectangle keeps the same fractions of width and height on the rotated canvas; it is not
    ''' turned with the picture.
    ''' </summary>
    Function RotateImageForCrop(ByVal sFile As String, OutFile As String, ByVal CropX As Single, ByVal CropY As Single, ByVal CropW As Single, ByVal CropH As Single, ByVal Angle As Single, Optional ByRef Img As Image = Nothing, Optional Opacity As Integer = 255, Optional ByVal NoTip As Boolean = False, Optional ByVal OverWr As Boolean = False, Optional ByVal JpegQuality As Integer = 80, Optional ByVal RotateOnly As Boolean = False, Optional ByVal PixMode As Integer = 0) As Image
        If Img Is Nothing Then Img = Image.FromFile(sFile)
        Dim W, H As Long
        W = Img.Width
        H = Img.Height
        ' The crop values become fractions first so they can scale to the new canvas: on a 400x300
        ' picture, CropX 100 becomes 0.25, and after a 90-degree turn the canvas is 300 wide, so
        ' CropX becomes 75.
        CropX = CropX / W
        CropW = CropW / W
        CropY = CropY / H
        CropH = CropH / H
        Img = ImageRotate(Img, Angle)
        Dim NW, NH As Integer
        NW = Img.Width
        NH = Img.Height
        ' RotateOnly saves the rotated picture to OutFile and skips the crop.
        If RotateOnly Then
            SaveImageToFile(Img, OutFile, JpegQuality, NoTip, False, False, True, True)
            Return Img
        End If
        CropX = CropX * NW
        CropW = CropW * NW
        CropY = CropY * NH
        CropH = CropH * NH
        ' DrawPicZone does the crop and the save to OutFile, and its result becomes both Img and
        ' the return value.
        Img = DrawPicZone("", CropX, CropY, CropW, CropH, 80, Img, 0, 0, OutFile, NoTip, Opacity, False, False, OverWr, False, 0)
        Return Img
    End Function
    ''' <summary>
    ''' Reduces the angle to 0-360 and hands it to the helper for its quadrant; positive angles turn
    ''' clockwise because screen y grows downward.
    ''' </summary>
    Private Function ImageRotate(ByVal imgSource As Image, ByVal degree As Single) As Image
        degree = degree Mod 360 ' 将degree转换为0-360度之间

        ' VB's Mod keeps the sign, so -450 becomes -90 above, then 270 here, which goes to
        ' Rotate270_360.
        If degree < 0F Then degree = 360 + degree

        If imgSource Is Nothing Then Return Nothing

        Dim img As Image = Nothing

        Try

            Select Case degree
                Case Is < 90   '第一象限 
                    img = Rotate0_90(imgSource, degree)
                Case Is < 180  '第二象限 
                    img = Rotate90_180(imgSource, degree)
                Case Is < 270  '第三象限  
                    img = Rotate180_270(imgSource, degree)
                Case Else  '第四象限  
                    img = Rotate270_360(imgSource, degree)
            End Select

        Catch
        End Try

        ' Any exception in a helper is swallowed, so the caller gets Nothing instead of an error.
        Return img
    End Function
    ''' <summary>
    ''' w and h are the bounding box of the turned picture: a 200x100 picture at 30 degrees needs
    ''' 173.2 + 50 = 223 by 100 + 86.6 = 187.
    ''' </summary>
    Private Function Rotate0_90(ByVal img As Image, ByVal degree As Single) As Image
        ' 度数转换成弧度 
        Dim resultImg As Bitmap
        Dim radian As Double

        radian = (degree / 180) * PI

        Dim w As Integer = CInt(img.Width * Math.Cos(radian) +
           img.Height * Math.Sin(radian))

        Dim h As Integer = CInt(img.Width * Math.Sin(radian) +
           img.Height * Math.Cos(radian))

        ' 创建画布 
        resultImg = New Bitmap(w, h, PixelFormat.Format24bppRgb)

        ' The canvas is 24bpp without alpha, so the corners outside the turned picture stay black.
        Dim g As Graphics = Graphics.FromImage(resultImg)

        ' 旋转 
        g.TranslateTransform(CSng(img.Height * Math.Sin(radian)), 0)

        ' The rotation is prepended to the earlier shift, so each point is turned first and then
        ' moved right by H·sin. This brings the bottom-left corner, which the turn sends to x =
        ' -H·sin (-50 in the example), back to x = 0.
        g.RotateTransform(degree)

        g.DrawImage(img, New Rectangle(0, 0, img.Width, img.Height))

        Return resultImg
    End Function
    ''' <summary>
    ''' The angle past 90 gives w and h, and the canvas is made h wide and w high to account for the
    ''' extra quarter turn; at exactly 90 degrees a 200x100 picture gets a 100x200 canvas.
    ''' </summary>
    Private Function Rotate90_180(ByVal img As Image, ByVal degree As Single) As Image

        Dim resultImg As Bitmap
        Dim radian As Double

        radian = ((degree - 90) / 180) * PI

        Dim w As Integer = CInt(img.Width * Math.Cos(radian) +
           img.Height * Math.Sin(radian))

        Dim h As Integer = CInt(img.Width * Math.Sin(radian) +
           img.Height * Math.Cos(radian))

        resultImg = New Bitmap(h, w, PixelFormat.Format24bppRgb)

        Dim g As Graphics = Graphics.FromImage(resultImg)

        ' 旋转 
        g.TranslateTransform(h, CSng(img.Height * Math.Sin(radian)))

        ' As in Rotate0_90, the turn applies before the shift; moving right by h brings the corner
        ' that the turn sends to x = -H back to 0.
        g.RotateTransform(degree)

        g.DrawImage(img, New Rectangle(0, 0, img.Width, img.Height))

        Return resultImg
    End Function
    ''' <summary>
    ''' Past 180 degrees the sides are not swapped. At exactly 180 the shift is (W, H), which moves
    ''' the turned picture, lying at negative x and y, back onto the canvas.
    ''' </summary>
    Private Function Rotate180_270(ByVal img As Image, ByVal degree As Single) As Image

        Dim resultImg As Bitmap
        Dim radian As Double

        radian = ((degree - 180) / 180) * PI

        Dim w As Integer = CInt(img.Width * Math.Cos(radian) +
           img.Height * Math.Sin(radian))

        Dim h As Integer = CInt(img.Width * Math.Sin(radian) +
           img.Height * Math.Cos(radian))

        resultImg = New Bitmap(w, h, PixelFormat.Format24bppRgb)

        Dim g As Graphics = Graphics.FromImage(resultImg)

        ' 旋转 
        g.TranslateTransform(CSng(img.Width * Math.Cos(radian)), h)

        g.RotateTransform(degree)

        g.DrawImage(img, New Rectangle(0, 0, img.Width, img.Height))

        Return resultImg
    End Function
    ''' <summary>
    ''' The sides are swapped again. At exactly 270 the turn sends (W, 0) to (0, -W), and the
    ''' downward shift of W·cos brings it to the top-left corner.
    ''' </summary>
    Private Function Rotate270_360(ByVal img As Image, ByVal degree As Single) As Image

        Dim resultImg As Bitmap
        Dim radian As Double

        radian = ((degree - 270) / 180) * PI

        Dim w As Integer = CInt(img.Width * Math.Cos(radian) +
           img.Height * Math.Sin(radian))

        Dim h As Integer = CInt(img.Width * Math.Sin(radian) +
           img.Height * Math.Cos(radian))

        resultImg = New Bitmap(h, w, PixelFormat.Format24bppRgb)

        Dim g As Graphics = Graphics.FromImage(resultImg)

        ' 旋转 
        g.TranslateTransform(0, CSng(img.Width * Math.Cos(radian)))

        g.RotateTransform(degree)

        g.DrawImage(img, New Rectangle(0, 0, img.Width, img.Height))

        Return resultImg
    End Function

    'CreateTiffFromFold 从一个文件夹创建一个Tiff批量文件
    'CompressMode=0 则不压缩
    Function CreateTiffFromFold(ByVal sOutTiffFile As String, ByVal InputFold As String, Optional IsVLD As Boolean = False, Optional ByVal ExtType As String = "*", Optional ByVal CompressMode As Integer = 0, Optional ByRef NoTip As Boolean = False, Optional ByVal JpegQuality As Integer = 80, Optional ByRef Suc As Boolean = False, Optional ByVal CompressModeValue As String = "0-None,1-LZW,2-CT3,3-CT4,4-RLE") As Object
        Dim sSrcFile() As String
        Dim iInd, Amount As Long
        Dim RtNow As Boolean = True
        Dim B1 As Bitmap
        Dim FrmCount As Integer
        Dim SrcImage As Image
        Dim SrcImg As Bitmap
        Dim CTmpPath As String = ""
        Dim MemStream As New System.IO.MemoryStream
        Dim eps As New EncoderParameters(2)
        ' When AppPath is still empty it becomes the executable's folder, which holds the
        ' temporary TmpTiff.tiff.
        If AppPath = "" Then
            AppPath = System.IO.Path.GetDirectoryName(Application.ExecutablePath)
        End If
        If CompressMode = 0 Then
            eps.Param(0) = New EncoderParameter(Encoder.Compression, EncoderValue.CompressionNone)
        ElseIf CompressMode = 1 Then
            eps.Param(0) = New EncoderParameter(Encoder.Compression, EncoderValue.CompressionLZW)
        ElseIf CompressMode = 2 Then
            eps.Param(0) = New EncoderParameter(Encoder.Compression, EncoderValue.CompressionCCITT3)
        ElseIf CompressMode = 3 Then
            eps.Param(0) = New EncoderParameter(Encoder.Compression, EncoderValue.CompressionCCITT4)
        ElseIf CompressMode = 4 Then
            eps.Param(0) = New EncoderParameter(Encoder.Compression, EncoderValue.CompressionRle)
        End If

        eps.Param(1) = New EncoderParameter(Encoder.SaveFlag, EncoderValue.MultiFrame)

        Dim FileExists As Boolean
        ' If the output already exists, its pages are rebuilt into AppPath/TmpTiff.tiff, which
        ' later replaces the output, so the old pages come first and the folder's pictures follow.
        If Dir(sOutTiffFile) <> "" Then '文件存在
            FrmCount = GetTiffFrames(sOutTiffFile)
            CTmpPath = AppPath & "/TmpTiff.tiff"
            ' Only the first page survives the PNG round trip; the loop below fetches the other
            ' pages one by one.
            B1 = Bitmap.FromFile(sOutTiffFile)
            B1.Save(MemStream, System.Drawing.Imaging.ImageFormat.Png) ' PNG: libgdiplus writes no indexed or multi-page picture as TIFF
            SrcImage = Image.FromStream(MemStream)    ' 载入tiff文件 
            SaveTiffPage(SrcImage, SrcImage, CompressMode, CTmpPath)  '将第一页存为新的临时文件
            B1.Dispose()
            B1 = Nothing
            FileExists = True
            For iInd = 1 To FrmCount - 1
                ' SavePath is empty, so the frame reader writes nothing; passing FrmCount spares a
                ' page recount on every call.
                SrcImg = GetSaveCurrentTifFrame(sOutTiffFile, iInd, "", "", FrmCount, False, SrcImg, "jpg", JpegQuality, NoTip, False)
                eps.Param(1) = New EncoderParameter(Encoder.SaveFlag, EncoderValue.FrameDimensionPage)
                ' The three-argument call adds SrcImg as a page of the file started from SrcImage,
                ' and the page bitmap is disposed afterwards.
                SaveTiffPage(SrcImage, SrcImg, CompressMode)
                ProgInfos = iInd & "/" & FrmCount
                SrcImg.Dispose()
                SrcImg = Nothing
                Application.DoEvents()
            Next
        End If
        If InputFold <> "" Then
            Dim FirstImg As Image
            sSrcFile = GetFiles(InputFold, Amount, ExtType, False)
            On Error Resume Next
            ' With no matching file the function ends here, before the flush and copy-back below.
            If sSrcFile(0) = "" Then
                Return Nothing
            End If
            FirstImg = Image.FromFile(sSrcFile(0))
            ' The first picture follows the copied pages when the output existed; otherwise it
            ' starts sOutTiffFile as page one.
            If FileExists Then
                eps.Param(1) = New EncoderParameter(Encoder.SaveFlag, EncoderValue.FrameDimensionPage)
                SaveTiffPage(SrcImage, FirstImg, CompressMode)  ' 先保存到开头 
            Else
                FirstImg.Save(MemStream, System.Drawing.Imaging.ImageFormat.Png) ' PNG: libgdiplus writes no indexed or multi-page picture as TIFF
                SrcImage = Image.FromStream(MemStream)

                SaveTiffPage(SrcImage, SrcImage, CompressMode, sOutTiffFile)        ' 保存至新文件
            End If
            For iInd = 1 To Amount - 1
                SrcImg = Image.FromFile(sSrcFile(iInd))
                eps.Param(1) = New EncoderParameter(Encoder.SaveFlag, EncoderValue.FrameDimensionPage)
                On Error Resume Next
                SaveTiffPage(SrcImage, SrcImg, CompressMode)     ' 加入第二页、第三页... 
                ProgInfos = iInd & "/" & Amount
                On Error Resume Next
                ' Each appended source file is deleted once it is added; the first file,
                ' sSrcFile(0), is kept.
                Kill(sSrcFile(iInd))
                SrcImg.Dispose()
                SrcImg = Nothing
                Application.DoEvents()
                ' Unless IsVLD is True, appending stops after index 10, so at most 11 folder
                ' pictures go in: the first plus ten more.
                If IsVLD = False And iInd >= 10 Then
                    Exit For
                End If

            Next
            FirstImg.Dispose()
            FirstImg = Nothing
        End If
        ' RtNow is always True, so this closing block runs whatever InputFold holds.
        If RtNow Or Dir(InputFold, FileAttribute.Directory) <> "" And InputFold <> "" Then
            Dim eps1 As New EncoderParameters(1)
            Dim Drv As String = sOutTiffFile.Substring(0, 1)
            eps1.Param(0) = New EncoderParameter(Encoder.SaveFlag, EncoderValue.Flush)
            ' The Flush save closes the multi-page file. On error 61, with tips enabled, it
            ' retries until the save succeeds or ShowDiskFullReport returns True; the On Error
            ' statement clears Err on each pass.
            Do
                On Error Resume Next
                SrcImage.SaveAdd(eps1)     ' 关闭文件 

                If Err.Number = 61 And NoTip = False Then '磁盘满了
                    If ShowDiskFullReport(Drv, NoTip) Then
                        Exit Do
                    End If
                End If
            Loop While Err.Number = 61 And NoTip = False
            SrcImage.Dispose()
            SrcImage = Nothing
            MemStream.Dispose()
            MemStream = Nothing
            If CTmpPath <> "" Then
                On Error Resume Next
                ' The temporary file exists only if the output existed at the start; it is copied
                ' over sOutTiffFile to put the rebuilt file in place, then deleted.
                FileCopy(CTmpPath, sOutTiffFile)
                On Error Resume Next
                Kill(CTmpPath)
            End If
        End If

    End Function

End Class
