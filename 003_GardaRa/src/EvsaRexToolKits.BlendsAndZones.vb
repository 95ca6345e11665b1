' Pixel-level and GDI+ compositing helpers for the toolkit class: alpha scaling, tiled or single
' translucent overlays, region cropping, per-channel blending, grid collages and side-by-side
' joins. Most methods accept either a file path or an already loaded bitmap, and several take that
' bitmap ByRef so the result replaces the caller's object. Results are also published through the
' shared MyImg field, and saving goes through SaveImageToFile when a path is given. The methods
' chain: ImagesBlend crops its foreground with DrawPicZone and scales it with ZoomImg, and
' DrawPicZone calls SetOpacity, so disposal inside one method reaches bitmaps the caller handed
' in.
Option Strict Off
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms


Partial Public Class EvsaRexToolKits


    ''' <summary>
    ''' Scales the alpha byte of every pixel by Opacity/255 on a 32-bit ARGB copy of the source.
    ''' Opacity is meant to be 0–255: 255 leaves alpha unchanged and 128 roughly halves it. With
    ''' SavePath empty the new bitmap is returned; with SavePath set it is written and disposed, and
    ''' the function returns Nothing.
    ''' </summary>
    Public Function SetOpacity(ByVal sFile As String, Optional ByRef SrcImg As Bitmap = Nothing, Optional ByVal Opacity As Single = 255, Optional ByVal SavePath As String = "", Optional ByVal ResaveAsNonPngFile As String = "", Optional ByRef NoTip As Boolean = True, Optional ByVal OpacityValue As String = "0-255") As Bitmap
        Dim sourceBitmap As Bitmap
        If SrcImg Is Nothing Then
            ' A file-loaded source is disposed further down like a passed-in one, releasing the
            ' lock Bitmap.FromFile holds on sFile before any save.
            sourceBitmap = Bitmap.FromFile(sFile)
        Else
            ' The caller's SrcImg object is disposed further down, so it must not be used after
            ' this call; the result is always a separate bitmap.
            sourceBitmap = SrcImg
        End If
        '透明度只有0~1
        Opacity = Opacity / 255

        '起始点（p1, p2）,维度（p3,p4）
        Dim bmData As New Imaging.BitmapData
        ' Copying into a new Bitmap and locking it as Format32bppArgb guarantees four bytes per
        ' pixel and a stride of exactly Width*4, whatever the source format was.
        Dim bmap As Bitmap = New Bitmap(sourceBitmap)
        Dim rec As New Rectangle(0, 0, sourceBitmap.Width, sourceBitmap.Height)
        bmData = bmap.LockBits(rec, Imaging.ImageLockMode.ReadWrite, Imaging.PixelFormat.Format32bppArgb)
        '貌似4位表示一个像素，共32位
        Dim bStep As Integer = bmData.Stride * bmData.Height
        ' The array has bStep+1 elements, so copying Length-1 bytes moves exactly Stride*Height
        ' bytes, the whole locked buffer.
        Dim bits(bStep) As Byte
        Runtime.InteropServices.Marshal.Copy(bmData.Scan0, bits, 0, bits.Length - 1)

        ' Locked 32bpp ARGB data is laid out B, G, R, A in memory, so offset i+3 is the alpha byte
        ' of each pixel.
        Dim o As Double = 0
        '修改像素Alpha，调整透明度。跳过像素很重要。不然出错
        For i = 0 To bits.Length - 4 Step 4
            'bits数组元素是字节类型，只能0-255，0完全透明，255完全不透明
            o = bits(i + 3)
            ' Worked example: alpha 200 with Opacity 128 gives 200*0.50196 = 100.39, which Option
            ' Strict Off rounds to 100 on the Byte store; a factor above 1 that pushes the product
            ' past 255 raises an overflow.
            o *= Opacity
            bits(i + 3) = o
        Next
        ' The modified bytes have to be copied back while the bits are still locked; after
        ' UnlockBits, Scan0 no longer refers to bmap's pixels.
        Runtime.InteropServices.Marshal.Copy(bits, 0, bmData.Scan0, bits.Length - 1)
        bmap.UnlockBits(bmData)
        sourceBitmap.Dispose()
        sourceBitmap = Nothing
        If SavePath <> "" Then
            ' Only the first character is kept, for the disk-full report; on a relative path it is
            ' not a drive letter.
            Dim FirstChar As String = SavePath.Substring(0, 1)           '用于磁盘容量检测
            Dim Ext As String = IO.Path.GetExtension(SavePath).ToLower
            Dim ParentDir As String = IO.Path.GetDirectoryName(SavePath)
            Do
                ' Error trapping stays on for the rest of the method, so Err is inspected after
                ' each call instead of exceptions being thrown.
                On Error Resume Next
                bmap.Save(SavePath)    '可能因不同图片类型存在BUG存在执行没有进行到写文件步骤，直接Err=0的疑问，比如tif
                ' Err 61 is the VB disk-full error. When NoTip is False the report is shown; a
                ' True return from ShowDiskFullReport abandons saving, otherwise the loop
                ' condition retries the same Save.
                If Err.Number = 61 And NoTip = False Then                      ' TIFF，JPEG均可能
                    If ShowDiskFullReport(FirstChar, NoTip) Then Exit Do
                ElseIf Err.Number = 0 Then
                    ' The result is reloaded from SavePath and saved again under
                    ' ResaveAsNonPngFile, after which SavePath is deleted, so only the second file
                    ' remains.
                    If ResaveAsNonPngFile <> "" Then    '先保存为png格式，再转存为指定格式的图片
                        bmap.Dispose()
                        bmap = Nothing
                        bmap = Bitmap.FromFile(SavePath)
                        bmap.Save(ResaveAsNonPngFile)
                        ' Disposing the reloaded image releases the lock Bitmap.FromFile holds on
                        ' SavePath, which Kill needs to delete it.
                        bmap.Dispose()
                        bmap = Nothing
                        On Error Resume Next
                        Kill(SavePath)  '删除保存的中间PNG格式图片
                    End If
                End If
            Loop While Err.Number = 61 And NoTip = False
            bmap.Dispose()
            bmap = Nothing
        Else
            Return bmap
        End If
    End Function


    ' 功能：两图片透明度叠加
    '返回计算后的图片
    Public Overloads Function OverlayPicsByOpacity(ByVal BackPic As String, ByVal ForPic As String,
    ByVal BackX As Integer, ByVal BackY As Integer, ByVal BackW As Integer, ByVal BackH As Integer,
    ByVal ForX As Integer, ByVal ForY As Integer, ByVal ForW As Integer, ByVal ForH As Integer,
    Optional ByVal JpegQuality As Integer = 80, Optional ByRef BackImg As Bitmap = Nothing,
    Optional ByVal ForImg As Bitmap = Nothing, Optional ByVal Opacity As Single = 0.5,
    Optional ByVal Savepath As String = "", Optional ByRef NoTip As Boolean = False, Optional ByVal ToGray As Boolean = False,
    Optional ByRef SpreadMulWater As Boolean = False, Optional ByVal OpacityTip As String = "0.00完全全透明，1.00完全不透明") As Bitmap

        ' Composes ForPic over BackPic on a fresh canvas of the background's size, with foreground
        ' alpha scaled by Opacity (0 to 1) through a colour matrix. Both inputs are disposed at
        ' the end, including objects passed as BackImg or ForImg; BackImg and MyImg then refer to
        ' the result.
        Dim bigImg As Bitmap
        If BackImg IsNot Nothing Then
            bigImg = BackImg
        Else
            bigImg = Bitmap.FromFile(BackPic)
        End If
        '透明度只有0~1
        Dim ForArea As Integer = 1
        Dim SmallImg As Bitmap
        If ForImg Is Nothing Then SmallImg = Bitmap.FromFile(ForPic) Else SmallImg = ForImg
        ' libgdiplus blends a 24-bit picture through the colour matrix over black, so it is drawn as 32-bit ARGB.
        If SmallImg.PixelFormat <> PixelFormat.Format32bppArgb Then SmallImg = New Bitmap(SmallImg)

        ' New Bitmap(width, height) is 32-bit ARGB, so transparent parts of the foreground keep
        ' showing the background drawn into it first.
        Dim tarimg As New Bitmap(bigImg.Width, bigImg.Height)    '最后的结果图片
        Dim Gfx As Graphics
        Gfx = Graphics.FromImage(tarimg)    '原图片
        Dim ImgA As New ImageAttributes
        Dim cmx As New ColorMatrix

        '背景图像BackImg作画板绘制
        Gfx.DrawImage(bigImg, New Rectangle(0, 0, bigImg.Width, bigImg.Height), 0, 0, bigImg.Width,
                      bigImg.Height, GraphicsUnit.Pixel)
        '创建颜色矩阵对象
        cmx.Matrix33 = Opacity

        ' Matrix33 multiplies source alpha, so Opacity 0.5 halves each foreground pixel's alpha
        ' before blending; the default identity elsewhere leaves the colours unchanged.
        ImgA.SetColorMatrix(cmx, ColorMatrixFlag.Default, ColorAdjustType.Bitmap)

        Dim x As Integer, y As Integer, n As Integer
        Dim H, W As Integer
        Dim Count As Integer   '按比例填充重复图片，实例：Gif.CopyrightDir(ByVal Path As String, MulWaterKey As String) ，固化水印效果
        ' Tiling mode ignores the Back and For positions and repeats the top-left ForW × ForH of
        ' the foreground across the whole canvas from (0,0); tiles at the right and bottom edges
        ' are clipped by the canvas.
        If SpreadMulWater Then     '按比例填充重复图片
            W = bigImg.Width : H = bigImg.Height
            ' PicSum only feeds the progress line. Example: a 100×100 canvas with 30×30 tiles
            ' gives 3.33*3.33+0.5 = 11.6, rounded to 12.
            Dim PicSum As Integer = System.Math.Round((H / ForH) * (W / ForW) + 0.5, 0)
            If OpacityTip.Contains("透明") Then OpacityTip = "" Else OpacityTip = "；" & OpacityTip
            ' Each loop bound is a Double converted to Integer, so 100/30 = 3.33 gives indices
            ' 0..3: four rows and four columns, the last ones reaching past the canvas edge. y
            ' starts at 0 from its declaration and grows by ForH per row, while x is reset for
            ' each row.
            For Row As Integer = 0 To (H / ForH)
                x = 0
                For n = 0 To (W / ForW)
                    On Error Resume Next
                    Gfx.DrawImage(SmallImg, New Rectangle(x, y, ForW, ForH),
                                                 0, 0,
                                                 ForW, ForH, GraphicsUnit.Pixel, ImgA)
                    Count += 1
                    Console.WriteLine(Count & "/" & PicSum & OpacityTip)
                    ' DoEvents keeps the form responsive during long tiling runs, and lets other
                    ' UI events run in the middle of this method.
                    Application.DoEvents()
                    x += ForW
                Next
                y += ForH
            Next
        Else
            '真正的图片叠加，背景图像上重新画上小图片
            On Error Resume Next
            ' Single overlay: the source rectangle (ForX, ForY, ForW, ForH) of the foreground is
            ' stretched into the destination rectangle (BackX, BackY, BackW, BackH).
            Gfx.DrawImage(SmallImg, New Rectangle(BackX, BackY, BackW, BackH),
                                         ForX, ForY,
                                         ForW, ForH, GraphicsUnit.Pixel, ImgA)
        End If
        If Savepath <> "" Then  '保存运算后的结果文件
            ' Saving happens before Gfx is disposed; the returned bitmap stays open for the
            ' caller.
            SaveImageToFile(tarimg, Savepath, JpegQuality, NoTip, ToGray, False, False, False)
        End If
        Gfx.Dispose()
        bigImg.Dispose()
        ' When the foreground was converted to 32-bit ARGB above, this disposes that copy and the
        ' object passed as ForImg is left alone; otherwise the passed-in ForImg is disposed.
        SmallImg.Dispose()
        MyImg = tarimg
        ' BackImg is ByRef, so the caller's variable now points at the composed image and further
        ' calls can chain on it.
        BackImg = tarimg
        Return tarimg
    End Function

  

    '功能：从原图中裁剪矩形范围，新建图片文件，转移到新坐标。
    '如果输出图片非PNG格式，输入PNG格式，可对其进行缩放，设置不透明度，设置继续背景图片只设置透明化，不设置缩放操作
    '参数：OverWrite,DisposeImageObj都是在使用已有图片对象（即直接传递图片对象参数进入）或不按原图片的宽高比例缩放图片时才有意义
    '返回：图片文件，以及通过Suc传递结果。
    '此函数相当于Crop工具,可以实现类似photoshop的图片裁剪功能,截取图片中的任意部分.若宽度和高度都小,
    '于原图片,则可以用来快速生成裁剪后图片，相当于AsposeCrop，可以实现类似photoshop的图片裁剪功能,截取图片中的任意部分
    '另，透明度只对png格式有意义，若是bmp,gif等格式，实际未指定透明度或Opacity=255，则强制透明度Opacity=255，防止BMP等设置透明度报错
    'DrawPicZone函数在Gif.vb类库中已自然变为Dllimport函数，获取图片部分区域形成新的图片。
    '向原图像指定区域上绘制其他图片，相当于Photoshop的时间轴叠加后，除外层图片的不透明部分花费外的其他地方，都可以看到底层图片
    Public Function DrawPicZone(ByVal BackFile As String, ByVal CutX As Integer, ByVal CutY As Integer,
    ByVal CutW As Integer, ByVal CutH As Integer, Optional ByVal JpegQuality As Integer = 80,
    Optional ByRef BackImg As Bitmap = Nothing, Optional ByVal NewW As Integer = 0, Optional ByVal NewH As Integer = 0,
    Optional ByRef Savepath As String = "", Optional ByRef NoTip As Boolean = False, Optional Opacity As Integer = 255,
    Optional ByRef ToGray As Boolean = False, Optional ByRef Suc As Boolean = False, Optional OverWrite As Boolean = False,
     Optional DisposeImageObj As Boolean = False, Optional RotateAngle As Integer = 0) As Bitmap
        ' Crops (CutX, CutY, CutW, CutH) into a new bitmap, optionally rotating the source first,
        ' then resizing to NewW × NewH, applying Opacity and saving. When BackFile is given and is
        ' a PNG, or Opacity is below 255, PngDrawZone does the work instead, and Savepath is
        ' forced to a .png name the caller sees through the ByRef argument.
        Suc = False

        If BackFile <> "" Then
            If IO.Path.GetExtension(BackFile).ToLower = ".png" Or Opacity < 255 Then
                ' Example: Savepath out\a.jpg becomes out/a.png; directory and base name are kept
                ' and only the extension changes.
                Savepath = IO.Path.GetDirectoryName(Savepath) & "/" & IO.Path.GetFileNameWithoutExtension(Savepath) & ".png"
                BackImg = PngDrawZone(BackFile, Savepath, CutX, CutY, CutW, CutH, BackImg, NewW, NewH,
                                Opacity, NoTip, Suc, OverWrite, ToGray, DisposeImageObj, RotateAngle)     '输出为png单独底层叠加调用的函数，包含旋转角度
                Return BackImg      '所得文件是Savepath指定，那就必须返回生成文件，而不是返回传入文件名
            End If
        End If
        Dim rec As Rectangle = New Rectangle(CutX, CutY, CutW, CutH)    '设置新画布的大小
        Dim IP As Bitmap      '原图像，一般会创建背景画布
        If BackImg IsNot Nothing Then
            IP = BackImg
        Else
            On Error Resume Next
            IP = Bitmap.FromFile(BackFile)     '创建原图片指针
            ' Under error trapping a failed load leaves IP as Nothing, which is reported by
            ' returning Nothing.
            If IP Is Nothing Then Return Nothing
        End If
        ' Rotation comes before the crop, so CutX, CutY, CutW and CutH are measured on the rotated
        ' image.
        If RotateAngle <> 0 Then IP = ImageRotate(IP, RotateAngle)   '考虑旋转角度

        Dim Dest As Bitmap = New Bitmap(rec.Width, rec.Height)      '新建一张宽width,高height的新图片  
        Dim g As Graphics = Graphics.FromImage(Dest)        '把Dest定义为画布  
        ' The source rectangle is copied 1:1 to (0,0) of Dest; parts of the rectangle lying
        ' outside the source stay transparent.
        g.DrawImage(IP, New Rectangle(0, 0, rec.Width, rec.Height), rec, GraphicsUnit.Pixel)    '指定裁剪区域 
        On Error Resume Next
        ' This disposes the source even when it came from the caller's BackImg, which is why
        ' BackImg is later replaced by a clone of the result.
        IP.Dispose() : IP = Nothing
        '处理大小缩放，透明度设置
        If NewW > 0 Then Dest = ZoomImg("", NewW, NewH, 1, Opacity, Dest, "", False, 80, False, False, False, False) : Opacity = 255
        ' SetOpacity disposes the bitmap it is given and returns a new one, so Dest has to be
        ' reassigned from its result.
        If Opacity < 255 Then Dest = SetOpacity("", Dest, Opacity, ,, True)
        ' A translucent result is written under a .png name, since a format without an alpha
        ' channel would drop the transparency.
        If Opacity < 255 Then Savepath = IO.Path.GetDirectoryName(Savepath) & "/" & IO.Path.GetFileNameWithoutExtension(Savepath) & ".png"
        If Savepath <> "" Then
            If OverWrite Then IP.Dispose() : IP = Nothing
            SaveImageToFile(Dest, Savepath, JpegQuality, NoTip, ToGray, Suc, OverWrite, DisposeImageObj)
        End If
        ' With DisposeImageObj the result, MyImg and BackImg are all released and the function
        ' returns Nothing; the assignment of True to Suc below is reached only on this path.
        If DisposeImageObj Then
            On Error Resume Next : MyImg.Dispose() : MyImg = Nothing
            On Error Resume Next : Dest.Dispose() : Dest = Nothing
            On Error Resume Next : BackImg.Dispose() : BackImg = Nothing
        Else
            ' Two separate clones are stored so that MyImg, BackImg and the returned Dest can each
            ' be disposed without affecting the others.
            MyImg = DirectCast(Dest.Clone, Bitmap)      '因BackImg(就是前一个BackImg对象）会自动释放，所以克隆其结果，Dest保存到MyImg和BackImg中
            BackImg = DirectCast(Dest.Clone, Bitmap)
            Return Dest
        End If
        Suc = True
    End Function



    ' 功能：两图片混合,此功能可实现将两图片叠加,替代PSimg水印添加功能,用于生成水印文字
    '       不过要对合图后的数据作进一步处理,可以实现图片透明度功能.且不需乘其他组件
    '第一张图片默认为底图，第二张图片叠加在第一张图片上
    '将img2合并到img1上生成新图片，重新定位后的img1为背景(底层)，重新定位缩放后的img2为子图(前景)
    Public Function ImagesBlend(ByVal BackFile As String, ByVal ForFile As String,
 ByVal BackX As Integer, ByVal BackY As Integer, ByVal BackW As Integer, ByVal BackH As Integer,
 ByVal ForX As Integer, ByVal ForY As Integer, ByVal ForW As Integer, ByVal ForH As Integer,
 Optional ByVal MixMode As Integer = 0, Optional ByRef SrcImg As Bitmap = Nothing,
 Optional ByRef ForImg As Bitmap = Nothing,
 Optional ByVal SavePath As String = "", Optional ByVal Opacity As Single = 255,
 Optional ByRef NoTip As Boolean = False, Optional ByVal JpegQuality As Integer = 80,
 Optional ByVal OpacityValue As String = "0-255", Optional ByVal ToGray As Boolean = False,
 Optional ByVal MixModeTips As String = "0-上下叠加，1-上下透明度叠加，2-正片叠底") As Bitmap
        ' Writes a foreground image into the window BackX, BackY, BackW × BackH of the background
        ' at byte level, in one of the MixMode modes. The result is a new bitmap, also stored in
        ' MyImg and handed back through SrcImg; parts of the window falling outside the background
        ' are dropped.
        Dim BackImgB As Bitmap, ForImgB As Bitmap
        If SrcImg IsNot Nothing Then BackImgB = SrcImg Else BackImgB = Bitmap.FromFile(BackFile)
        If ForImg IsNot Nothing Then ForImgB = ForImg Else ForImgB = Bitmap.FromFile(ForFile)
        ' The foreground is cropped when a sub-region is asked for, then scaled to BackW × BackH.
        If ForX <> 0 Or ForY <> 0 Or ForW <> ForImgB.Width Or ForH <> ForImgB.Height Then
            ' The crop goes through DrawPicZone with an empty file name, which skips its PNG
            ' branch, and NewW 0, which skips resizing; DrawPicZone disposes the bitmap it
            ' receives, including a caller's ForImg.
            ForImgB = DrawPicZone("", ForX, ForY, ForW, ForH, JpegQuality, ForImgB, 0, -1)
        End If
        If ForImgB.Width <> BackW Or ForImgB.Height <> BackH Then  ' 缩放到目标宽高
            ' Scaling to exactly BackW × BackH is what lets the index arithmetic below map one
            ' foreground pixel to each background pixel in the window.
            ForImgB = ZoomImg(ForFile, BackW, BackH, 1, 255, ForImgB, "", NoTip, 80, False, False, False, False)
        End If

        '起始点（p1, p2）,维度（p3,p4）
        Dim bmData1 As New Imaging.BitmapData
        ' Both images are copied and locked as 32bpp ARGB, so each row is exactly Width*4 bytes
        ' and pixel offsets follow from the width alone.
        Dim bmap1 As Bitmap = New Bitmap(BackImgB)
        Dim rec1 As New Rectangle(0, 0, BackImgB.Width, BackImgB.Height)
        bmData1 = bmap1.LockBits(rec1, Imaging.ImageLockMode.ReadWrite, Imaging.PixelFormat.Format32bppArgb)
        Dim bStep1 As Integer = bmData1.Stride * bmData1.Height            '貌似4位表示一个像素,  Stride=像素宽度
        Dim bits1(bStep1) As Byte
        Runtime.InteropServices.Marshal.Copy(bmData1.Scan0, bits1, 0, bits1.Length - 1)

        Dim bmData2 As New Imaging.BitmapData
        Dim bmap2 As Bitmap = New Bitmap(ForImgB)
        Dim rec2 As New Rectangle(0, 0, ForImgB.Width, ForImgB.Height)
        bmData2 = bmap2.LockBits(rec2, Imaging.ImageLockMode.ReadWrite, Imaging.PixelFormat.Format32bppArgb)
        Dim bStep2 As Integer = bmData2.Stride * bmData2.Height            '貌似4位表示一个像素
        Dim bits2(bStep2) As Byte
        Runtime.InteropServices.Marshal.Copy(bmData2.Scan0, bits2, 0, bits2.Length - 1)

        '透明度只有0~1
        Dim o As Double = 0, j As Integer
        Dim XNum As Long = -1      '判断横排重新计数，从0开始不能自动赋初值
        Dim n As Integer = 0
        For i = 0 To bits1.Length - 4 Step 4
            ' For pixel number i\4, XNum is its row and j its column. Example: a 100-pixel-wide
            ' background and i = 2848 gives pixel 712, row 7, column 12.
            XNum = i \ 4 \ BackImgB.Width
            j = i \ 4 Mod BackImgB.Width
            '若Y坐标未到,直接下一行
            If j >= BackX And j < (BackX + BackW) Then
                If XNum >= BackY And XNum < (BackY + BackH) Then
                    ' Offset into the foreground buffer, whose rows are BackW pixels wide. With
                    ' BackX 10, BackY 5 and BackW 20, the pixel at row 7, column 12 maps to
                    ' ((7-5)*20 + 12-10)*4 = 168.
                    n = ((XNum - BackY) * BackW + j - BackX) * 4
                    ' Mode 0 replaces the colour bytes (B, G, R order) and makes the pixel fully
                    ' opaque; the foreground's own alpha is not used.
                    If MixMode = 0 Then
                        bits1(i) = bits2(n)
                        bits1(i + 1) = bits2(n + 1)
                        bits1(i + 2) = bits2(n + 2)
                        bits1(i + 3) = 255
                    ElseIf MixMode = 1 Then
                        ' Mode 1 mixes each channel with weight Opacity/255 on the foreground and
                        ' stores Opacity as the pixel's alpha, so Opacity has to stay within 0–255
                        ' for the Byte store.
                        bits1(i) = BlendColor(bits1(i), bits2(n), Opacity)
                        bits1(i + 1) = BlendColor(bits1(i + 1), bits2(n + 1), Opacity)
                        bits1(i + 2) = BlendColor(bits1(i + 2), bits2(n + 2), Opacity)
                        bits1(i + 3) = Opacity
                    ElseIf MixMode = 2 Then     '正片叠底
                        ' Multiply mode: the product is taken in Integer to avoid Byte overflow,
                        ' e.g. 200 and 100 give 20000\255 = 78; a black foreground gives black and
                        ' a white one leaves the background.
                        bits1(i) = CInt(bits1(i)) * bits2(n) \ 255
                        bits1(i + 1) = CInt(bits1(i + 1)) * bits2(n + 1) \ 255
                        bits1(i + 2) = CInt(bits1(i + 2)) * bits2(n + 2) \ 255
                        bits1(i + 3) = Opacity
                    ElseIf MixMode = 3 Then

                    End If
                End If
            End If
        Next
        ' Only the background buffer is written back, so the result is bmap1 alone.
        Runtime.InteropServices.Marshal.Copy(bits1, 0, bmData1.Scan0, bits1.Length - 1)
        bmap1.UnlockBits(bmData1)
        If SavePath <> "" Then
            SaveImageToFile(bmap1, SavePath, JpegQuality, NoTip, ToGray, False, False, False)
        End If
        MyImg = bmap1 '保存当前结果
        ' SrcImg is ByRef, so a caller passing its working bitmap receives the blended result in
        ' its place.
        SrcImg = bmap1  '将结果返回给BackImg，也就是将当前处理图片保存到BackImg也给以后的函数调用
        Return bmap1
    End Function


    '功能：按行列将多张图片缩放后依次拼贴到指定大小的画布上
    'ImgFiles为以回车换行分隔的图片文件列表
    Public Function CoupleImages(ByVal Canvas As String, ByVal ImgFiles As String, ByVal CanvasW As Integer, ByVal CanvasH As Integer,
    ByVal Rows As Integer, ByVal Cols As Integer, Optional ByVal Space As Integer = 0, Optional ByVal BoarderWidth As Integer = 0,
    Optional ByVal SaveToFile As String = "", Optional ByVal JpegQuality As Integer = 80, Optional ByVal NoSpace As Boolean = True,
    Optional ByRef NoTip As Boolean = False, Optional ByVal ToGray As Boolean = False) As Image
        ' Lays out up to Rows × Cols images from the CRLF-separated list, row by row, each shrunk
        ' to fit its cell with aspect ratio kept and centred in it, on the Canvas image scaled to
        ' CanvasW × CanvasH.
        If NoSpace Then Space = 0
        ' Cells share what is left after two borders and the gaps between cells. Example: CanvasW
        ' 1000, border 10, 3 columns and Space 5 give (1000-20-10)/3 = 323.33, stored as 323.
        Dim CellW As Integer = (CanvasW - BoarderWidth * 2 - (Cols - 1) * Space) / Cols     '单元格宽度
        Dim CellH As Integer = (CanvasH - BoarderWidth * 2 - (Rows - 1) * Space) / Rows     '单元格高度
        Dim Index As Integer
        Dim Ratio As Single
        Dim OffX, OffY, PicW, PicH As Integer
        Dim PosX As Integer = BoarderWidth
        Dim PosY As Integer = BoarderWidth
        Dim Files() As String = Split(ImgFiles, vbCrLf)
        ' FileCount is the last index, not the count; a trailing CRLF leaves an empty final entry.
        Dim FileCount As Integer = Files.GetUpperBound(0)
        Dim Imgs(Rows - 1, Cols - 1) As Image
        Dim CanvasImg As Image = Image.FromFile(Canvas)
        Dim Loaded As Boolean
        ' The canvas is scaled through ZoomImg first; if that yields Nothing, ZoomPic rewrites the
        ' Canvas file itself at the new size and it is reloaded.
        CanvasImg = ZoomImg("", CanvasW, CanvasH, 1, 255, CanvasImg, "", False, 80, False, False, False, False)
        Loaded = CanvasImg IsNot Nothing
        If Not Loaded Then
            Canvas = ZoomPic(Canvas, Canvas, CanvasW, CanvasH)
            CanvasImg = Image.FromFile(Canvas)
        End If
        For Row As Integer = 0 To Rows - 1
            For Col As Integer = 0 To Cols - 1
                ' Index only advances when an image is placed, so the first blank entry is never
                ' consumed and ends placement for all remaining cells.
                If Index <= FileCount AndAlso Files(Index) <> "" Then
                    Imgs(Row, Col) = Image.FromFile(Files(Index))
                    PicW = Imgs(Row, Col).Width
                    PicH = Imgs(Row, Col).Height
                    ' Example: an 800×600 picture in a 323×300 cell has Ratio 1.333; width is
                    ' capped to 323 and height becomes 242, which already fits, so the second cap
                    ' does nothing.
                    Ratio = PicW / PicH
                    '按宽高比例缩放到单元格内
                    If PicW > CellW Then
                        PicW = CellW
                        PicH = PicW / Ratio
                    End If
                    If PicH > CellH Then
                        PicH = CellH
                        PicW = PicH * Ratio
                    End If
                    ' When ZoomImg yields Nothing, ZoomPic writes the scaled picture to Tmp.bmp
                    ' under AppPath and it is loaded from there, reusing the same file for every
                    ' cell.
                    Imgs(Row, Col) = ZoomImg("", PicW, PicH, 1, 255, Imgs(Row, Col), "", False, 80, False, False, False, False)
                    Loaded = Imgs(Row, Col) IsNot Nothing
                    If Not Loaded Then
                        ZoomPic(Files(Index), AppPath & "\Tmp.bmp", PicW, PicH)
                        Imgs(Row, Col) = Image.FromFile(AppPath & "\Tmp.bmp")
                    End If
                    '在单元格中居中
                    OffX = (CellW - PicW) / 2
                    ' Centring offsets: with the 323×242 picture in a 323×300 cell, OffX is 0 and
                    ' OffY is 29.
                    OffY = (CellH - PicH) / 2
                    ' OverlayImgs draws the scaled picture onto the canvas at full opacity and its
                    ' result replaces CanvasImg, so each cell builds on the previous ones.
                    CanvasImg = OverlayImgs("", PosX + OffX, PosY + OffY, PicW, PicH, "", CanvasImg, Imgs(Row, Col), 80, "", False, 1, False, False, False, False, False, "0-1")
                    Imgs(Row, Col).Dispose()
                    Imgs(Row, Col) = Nothing
                    Index += 1
                    ProgInfos = Index & "/" & FileCount
                    ' PosX moves one cell plus the gap after each placed picture; at each new row
                    ' it returns to the border while PosY moves down one cell plus the gap.
                    PosX += CellW + Space
                End If
                Application.DoEvents()
            Next
            PosX = BoarderWidth
            PosY += CellH + Space
        Next
        If SaveToFile <> "" Then
            SaveImageToFile(CanvasImg, SaveToFile, JpegQuality, NoTip, ToGray, False, False, False)
        End If
        Return CanvasImg
    End Function


    '按不透明度混合单个颜色分量，Opacity为0~255
    Private Function BlendColor(ByVal BackgroundColor As Byte, ByVal ForColor As Byte, Optional ByVal Opacity As Single = 128) As Byte
        ' Linear mix of one channel: Opacity 255 gives the foreground and 0 the background.
        ' Example: background 100, foreground 200, Opacity 128 give (25600 + 12700)/255 = 150.2,
        ' stored as 150.
        Return (ForColor * Opacity + BackgroundColor * (255 - Opacity)) / 255
    End Function


    '将2张图片合并

    '参数  Img1File        图片文件全路径.如:"D:\Temp\Test\1.jpg",
    '      Img2File        图片文件全路径.如:"D:\Temp\Test\2.jpg",
    '      BoardWidth      结果图片边框宽度
    '      FillRed         边框填充色红色分量值0~255
    '      FillGreeen      边框填充色绿色分量值0~255
    '      FillBlue        边框填充色蓝色分量值0~255
    '      BoardRed        边框颜色红色亮度值0~255
    '      BoardGreen      边框颜色绿色亮度值0~255
    '      BoardBlue       边框颜色蓝色亮度值0~255
    'UpDown为TRUE时,Img2File在Img1File下方UpDown为FALSE时,Img2在Img1File右边
    '实现添加边框，不过可略增大画布面积,包括图片文件的载入
    Function BindImages(ByVal Img1File As String, ByVal Img2File As String, ByVal BoardWidth As Integer,
      ByVal FillRed As Integer, ByVal FillGreen As Integer, ByVal FillBlue As Integer, ByVal FillAplpha As Integer,
      ByVal BoardRed As Integer, ByVal BoardGreen As Integer, ByVal BoardBlue As Integer, ByRef DestImg As Image,
      Optional ByRef Image1 As Image = Nothing, Optional ByRef Image2 As Image = Nothing, Optional UpDown As Boolean = True,
      Optional SavePath As String = "", Optional JpegQuality As Integer = 80, Optional ByRef NoTip As Boolean = False, Optional ToGray As Boolean = False) As Image
        ' Joins two images side by side (UpDown False) or one above the other (UpDown True) on a
        ' canvas grown by BoardWidth on every side, filled with FillColor and outlined in
        ' BoardColor; the outline uses FillAplpha as its alpha too.
        Dim FillColor As Color = Color.FromArgb(FillAplpha, FillRed, FillGreen, FillBlue)
        Dim BoardColor As Color = Color.FromArgb(FillAplpha, BoardRed, BoardGreen, BoardBlue)
        Dim Im1, Im2 As Image
        If Image1 Is Nothing = False Then Im1 = Image1 Else Im1 = Image.FromFile(Img1File)
        If Image2 Is Nothing = False Then Im2 = Image2 Else Im2 = Image.FromFile(Img2File)
        Dim w, h As Integer
        ' The joined axis adds the two sizes and the other axis takes the larger one. Example:
        ' 400×300 and 200×200 side by side give a 600×300 area.
        If UpDown = False Then      '横向拼接,指定大小无意义
            w = Im1.Width + Im2.Width
            If Im1.Height >= Im2.Height Then h = Im1.Height Else h = Im2.Height
        Else                        '纵向拼接
            h = Im1.Height + Im2.Height
            If Im1.Width >= Im2.Width Then w = Im1.Width Else w = Im2.Width
        End If

        '替代Asposebind函数
        If UpDown = False Then      '横向拼接,指定大小无意义
            Dim W1, H1 As Integer
            Dim DestPic As Bitmap
            '建立画布大小
            DestPic = New Bitmap(w + 2 * BoardWidth, h + 2 * BoardWidth)
            Dim g As Graphics
            g = Graphics.FromImage(DestPic)
            Dim r As Rectangle
            ' The rectangle is one pixel smaller than the canvas on each axis so that
            ' DrawRectangle's outline, which covers the right and bottom edges, stays inside the
            ' bitmap.
            r = New Rectangle(0, 0, w - 1 + 2 * BoardWidth, h - 1 + 2 * BoardWidth)  '新建色块的外框
            g.FillRectangle(New SolidBrush(FillColor), r)                                   '给一个有颜色的长方形,定位按窗体定坐标的.和上,左边的，长宽应减一
            g.DrawRectangle(New Pen(BoardColor), r)
            ' The shorter image is centred vertically; with h 300 and a 200-high image the offset
            ' is 50, and Math.Round's banker's rounding sends 0.5 to 0.
            H1 = Math.Round((h - Im1.Height) / 2)        '原图纵坐标
            g.DrawImage(Im1, BoardWidth, H1 + BoardWidth)
            H1 = Math.Round((h - Im2.Height) / 2)       '要添加的纵坐标

            ' The second image starts right after the first one's width, so no gap separates them
            ' apart from the border.
            g.DrawImage(Im2, Im1.Width + BoardWidth, H1 + BoardWidth)
            BindImages = DestPic
            g.Dispose()
        Else                        '纵向拼接
            Dim W1, H1 As Integer
            Dim DestPic As Bitmap
            '建立画布大小
            DestPic = New Bitmap(w + 2 * BoardWidth, h + 2 * BoardWidth)
            Dim g As Graphics
            g = Graphics.FromImage(DestPic)
            Dim r As Rectangle
            r = New Rectangle(0, 0, w - 1 + 2 * BoardWidth, h - 1 + 2 * BoardWidth)  '新建色块的外框
            g.FillRectangle(New SolidBrush(FillColor), r)                                   '给一个有颜色的长方形,定位按窗体定坐标的.和上,左边的，长宽应减一
            g.DrawRectangle(New Pen(BoardColor), r)
            ' Vertical join: each image is centred horizontally, and the second starts right below
            ' the first one's height.
            W1 = Math.Round((w - Im1.Width) / 2)
            H1 = BoardWidth
            g.DrawImage(Im1, W1 + BoardWidth, H1)
            W1 = Math.Round((w - Im2.Width) / 2)
            g.DrawImage(Im2, W1 + BoardWidth, Im1.Height + BoardWidth)
            BindImages = DestPic
            g.Dispose()
        End If

        ' BindImages here is the function's return value set above; the saved file and both clones
        ' come from that one bitmap.
        If SavePath <> "" Then SaveImageToFile(BindImages, SavePath, JpegQuality, NoTip, ToGray, False, False, False)     '保存到文件
        MyImg = DirectCast(BindImages.Clone, Bitmap)
        ' MyImg and DestImg receive separate clones, so disposing the returned image leaves them
        ' valid; the input images are not disposed here.
        DestImg = DirectCast(BindImages.Clone, Image)
    End Function


End Class
