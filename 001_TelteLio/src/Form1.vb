' Runs as a command-line image tool. Form1_Load splits the single tab-separated argument, picks a
' mode from its first field, and ends the process with End before the form is shown. Mode 4 builds
' an animated GIF through CreateGif. Mode 3 makes randomly cropped, resized and watermarked copies
' through PicDeplicate. Modes 0 and 1 cut a region to an ellipse or a rounded rectangle on a
' transparent PNG, and mode 2 lays a text mask over a picture with Aspose.Imaging. The helpers
' (ZoomImg, CropImage, SetOpacity, OverlayPicsByOpacity, PrintText) take an image ByRef or by path
' and hand back a new Bitmap, often disposing what they got, so callers keep the returned image;
' progress goes to standard output, and batch and GIF runs talk to the caller through
' GetSetting/SaveSetting values under "JaltaTo", "Default".
Imports System.IO
Imports System.IO.Directory
Imports System.IO.Path
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports Gif.Components

Public Class Form1

    ''' <summary>
    ''' Values shared across methods. MyImg is set by ZoomImg, OverlayImgs and OverlayPicsByOpacity
    ''' to the last image they made, and is disposed by SaveImageToFile when that disposes. AGE
    ''' holds the GIF encoder between CreateGif calls. AppPath is filled on first use by several
    ''' methods. InFile, OutFile, Lic, Opacity, NoTip, Quality, BatMode, OverWr, Abort and ListFile
    ''' carry values parsed from the command line.
    ''' </summary>
    Private ProgInfos As String, NoTip As Boolean, MyImg As Image, AppPath As String, MaxW As Integer, MaxH As Integer,
        oStreamReader As System.IO.StreamReader, HasExit As Boolean, ThreadHasExit As Boolean,
        oProcess As Process, MulImages() As Bitmap, AGE As AnimatedGifEncoder, ListFile As String, OverWr As Boolean,
        Abort As Boolean, Lic As String, InFile As String, OutFile As String, Quality As Integer,
        Opacity As Single, BatMode As Integer
    '调用DLL
    '取图片宽高
    Private Declare Function GetWidHeight Lib "ImageHandle.dll" (ByVal PicFileName As String, ByRef Width As Integer,
                                                                 ByRef Hight As Integer) As Boolean
    '旋转图片
    Private Declare Function RotatePicture Lib "ImageHandle.dll" (ByVal PicFileName As String,
                                                                  ByVal OutFileName As String, ByVal Angle As Integer,
                                                                  ByVal R As Integer, ByVal g As Integer, ByVal b As Integer,
                                                                  Optional Quality As Integer = 80) As Boolean
    '遮照贴图
    Private Declare Function MaskCopy Lib "ImageHandle.dll" (ByVal mask As String, ByVal dst As String, ByVal x As Integer,
                                                             ByVal y As Integer, Optional R As Integer = 0,
                                                             Optional g As Integer = 0, Optional b As Integer = 0, Optional Alpha As Integer = 50,
                                                             Optional beta As Integer = 50) As Boolean
    '加载一个图片到内存，返回该图片的指针
    Private Declare Function xLoadImage Lib "ImageHandle.dll" (ByVal file As String) As Integer
    '将一个图片保存到文件
    Private Declare Function xSaveImage Lib "ImageHandle.dll" (ByVal Img As Integer, ByVal file As String) As Boolean
    '释放一个已加载的图片
    Private Declare Sub xReleaseImage Lib "ImageHandle.dll" (ByVal Img As Integer)
    '遮照贴图
    Private Declare Sub xMaskCopy Lib "ImageHandle.dll" (ByVal mask As Integer, ByVal dst As Integer, ByVal x As Integer,
                                                         ByVal y As Integer, Optional R As Integer = 0, Optional g As Integer = 0,
                                                         Optional b As Integer = 0, Optional Alpha As Integer = 20,
                                                         Optional beta As Integer = 80)

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Command() returns the whole argument string; with none, the process ends at once.
        Dim sc As String = Command()
        If sc = "" Then End
        ' Mono wraps an argument that holds a space in quotes.
        If sc.Length > 1 AndAlso sc.StartsWith("""") AndAlso sc.EndsWith("""") Then sc = sc.Substring(1, sc.Length - 2)
        ' All parameters come as one string with tab-separated fields: field 0 is the mode, 1 and
        ' 2 are paths, and the rest depend on the mode. Numeric fields use implicit VB conversion,
        ' so a non-numeric value there raises an error.
        Dim mars() As String = sc.Split(ControlChars.Tab)
        Dim Mode As Integer = mars(0)
        InFile = mars(1)
        OutFile = mars(2)
        ' Mode 4: InFile holds the GIF to write and OutFile the background canvas. Frames come
        ' either all at once, from a CR LF separated list in field 4 or a folder in field 5
        ' filtered by the extension list in field 6, or one at a time through the GifMake setting.
        If Mode = 4 Then '生成动态gif图片
            Dim MyValue As String, mInputFold As Boolean
            Dim sOutGifFile As String = InFile,
                BackCanvas As String = OutFile,
                Delay As Integer = mars(3)
            ' A delay outside 100–6000 falls back to 500: 50 becomes 500, while 2000 is kept.
            If Delay < 100 Or Delay > 6000 Then Delay = 500
            ' Boolean fields accept "1" or "True"; anything else is False. MultiImages is also
            ' forced on whenever a folder or list is given. NoTip here is a local and leaves the
            ' NoTip field untouched.
            Dim InfilesForArray As String = mars(4),
                InputFile As String = "",
                InputFold As String = mars(5),
                ExtType As String = mars(6),
                IsVLD As Boolean = mars(7) = "1" Or mars(7) = "True",
                SaveMe As Boolean = False,
                NoTip As Boolean = mars(8) = "1" Or mars(8) = "True",
                MultiImages As Boolean = mars(9) = "1" Or mars(9) = "True" Or InputFold <> "" Or InfilesForArray <> "",
                Suc As Boolean = mars(10) = "1" Or mars(10) = "True"
            Dim bitmap As Bitmap, AddI As Integer, GifMaxW As Integer, GifMaxH As Integer, GifImages() As Bitmap
            ' A leftover "over" from an earlier run is cleared first, so it is not read as the end
            ' of this one.
            MyValue = GetSetting("JaltaTo", "Default", "GifMake")
            If MyValue = "over" Then
                SaveSetting("JaltaTo", "Default", "GifMake", "")
            End If
            ' Handshake through GifMake: the caller writes an image path, this loop hands it to
            ' CreateGif and answers "ok". A path prefixed with "over" marks the last image, and
            ' "abort" stops the loop. The loop polls the setting without sleeping while it waits.
            Do
                MyValue = GetSetting("JaltaTo", "Default", "GifMake")
                If MyValue <> "" Or InputFold <> "" Or InfilesForArray <> "" Then '传参
                    ' "over/tmp/last.png" sets mInputFold, and Mid from position 5 leaves
                    ' "/tmp/last.png".
                    mInputFold = InStr(MyValue, "over") = 1
                    If mInputFold Then MyValue = Mid(MyValue, 5)
                    ' Dir returns "" for a path that names no existing file, so other values are
                    ' skipped unless a folder or list drives the run.
                    If Dir(MyValue) <> "" Or InputFold <> "" Or InfilesForArray <> "" Then
                        InputFile = MyValue
                        ' SaveMe makes CreateGif finish the GIF on this call: for the last image,
                        ' or at once when a folder or list supplies every frame. SaveMe becoming
                        ' True also ends the loop.
                        SaveMe = mInputFold Or InputFold <> "" Or InfilesForArray <> ""
                        CreateGif(sOutGifFile, BackCanvas, 9999, Delay, InfilesForArray, InputFile, InputFold, ExtType, bitmap, AddI, IsVLD, SaveMe, NoTip, MultiImages, GifMaxW, GifMaxH, GifImages, False, Suc, SaveMe)
                        ' Until the last image, "ok" tells the caller the frame was taken and the
                        ' next path may be written.
                        If Not SaveMe Then Call SaveSetting("JaltaTo", "Default", "GifMake", "ok")
                    End If
                End If
            Loop While MyValue <> "over" And MyValue <> "abort" And Not SaveMe
            ' Resets GifMake after an abort; the "over" that CreateGif wrote stays for the caller (the next run
            ' clears it).
            If Not SaveMe Then Call SaveSetting("JaltaTo", "Default", "GifMake", "")
        ElseIf Mode = 3 Then '图片拆碎，生成多张
            ' Mode 3: field 3 is the output extension, 4 the number of copies, then flags, font
            ' and watermark settings. OverlayPng, RndOpacityText and RndOpacityLogo are each
            ' skipped by PicDeplicate when empty. Alpha is read as a Single and passed rounded by
            ' CInt.
            Dim SaveExt As String = mars(3),
                GenerateCount As Integer = mars(4),
                RndCropAndResized As Boolean = mars(5) = "1" Or mars(5) = "True",
                ResizeWH As Boolean = mars(6) = "1" Or mars(6) = "True",
                OverlayPng As String = mars(7),
                RndOpacityText As String = mars(8),
                Fontname As String = mars(9),
                Fontsize As Integer = mars(10),
                Alpha As Single = mars(11),
                SpreadText As Boolean = mars(12) = "1" Or mars(12) = "True",
                RndOpacityLogo As String = mars(13),
                SpreadLogo As Boolean = mars(14) = "1" Or mars(14) = "True",
                AddNoise As Boolean = mars(15) = "1" Or mars(15) = "True",
                Quality As Integer = mars(16),
                NoTip As Boolean = mars(17),
                TextRotateAngle As Integer = mars(18),
                NoNewFold As Boolean = mars(19) = "1" Or mars(19) = "True"
            ' With Resume Next here, an error that PicDeplicate does not handle itself returns
            ' control to the statement after the call, so the run still reaches End.
            On Error Resume Next
            PicDeplicate(InFile, OutFile, SaveExt, GenerateCount, RndCropAndResized, ResizeWH, OverlayPng, RndOpacityText,
                         Fontname, Fontsize, CInt(Alpha), SpreadText, RndOpacityLogo, SpreadLogo, AddNoise, Quality, NoTip,
                         TextRotateAngle, NoNewFold, "0全透明，255不透明", "0完全透明，1完全不透明")
        ElseIf Mode = 0 Then '第0种模式，圆形转蒙版
            ' Mode 0 cuts a circle or ellipse: field 3 is the Aspose license file, and field 4 set
            ' to 1 selects batch mode.
            Lic = mars(3)
            BatMode = mars(4)
            Dim f_X As Integer, f_Y As Integer, f_Width As Integer, f_Height As Integer, f_Radius As Integer
            Dim IsCircle As Boolean
            Dim oStreamReader As StreamReader
            Dim MaxCount As Integer
            Dim linesInFile As String() 'InFile OutFile X Y W H Radius
            Dim Index As Integer
            ' Batch mode: field 5 names a list file, 6 the opacity (0–255, 255 opaque), 7 NoTip, 8
            ' the shape code and 9 MaxCount. Each list line carries its own paths and geometry.
            If BatMode = 1 Then '批处理，从文件列表读入
                ListFile = mars(5)
                Opacity = CType(mars(6), Single)
                NoTip = CType(mars(7), Boolean)
                ' Shape code 3 selects a circle; any other value gives an ellipse.
                IsCircle = CType(mars(8), Double) = 3
                On Error Resume Next
                ' The platform default encoding is used unless the list file starts with a
                ' byte-order mark.
                oStreamReader = New StreamReader(ListFile, System.Text.Encoding.Default, detectEncodingFromByteOrderMarks:=True)
                ' If the list cannot be opened, the batch is skipped and control continues into
                ' the single-image parsing below, using the same fields.
                If Err.Number Then
                    oStreamReader = Nothing
                Else
                    MaxCount = mars(9)

                    ' Abort and CmdProg are reset before the loop, so stale values from an earlier
                    ' run neither stop it nor hold it up.
                    SaveSetting("JaltaTo", "Default", "Abort", 0)
                    SaveSetting("JaltaTo", "Default", "CmdProg", "")

                    Do Until oStreamReader.EndOfStream
                        ' Each line is trimmed and split on tabs into InFile, OutFile, X, Y, W, H
                        ' and Radius.
                        linesInFile = oStreamReader.ReadLine.Trim.Split(ControlChars.Tab)
                        Index += 1
                        InFile = linesInFile(0)
                        ' Executing On Error Resume Next clears Err, so the check below sees only
                        ' a failure of this line: a line with fewer than two fields ends the
                        ' batch. Geometry fields that are missing leave the previous line's values
                        ' in place.
                        On Error Resume Next
                        OutFile = linesInFile(1)
                        If Err.Number Then Exit Do
                        ' Dir returns only the file name of an existing path, or "" when nothing
                        ' is there. So OverWr is true when OutFile already exists with the same
                        ' file name as InFile (a/x.png and b/x.png), and also when neither exists.
                        OverWr = Dir(InFile) = Dir(OutFile)
                        f_X = linesInFile(2)
                        f_Y = linesInFile(3)
                        f_Width = linesInFile(4)
                        f_Height = linesInFile(5)
                        f_Radius = linesInFile(6)
                        CircleOvalCropImage(InFile, f_X, f_Y, f_Width, f_Height, f_Radius, Lic, OutFile, Opacity, IsCircle, NoTip, OverWr)
                        Application.DoEvents()

                        ' The caller may set Abort to 1 at any time. It is read after each image,
                        ' so the image in progress is finished first.
                        Abort = GetSetting("JaltaTo", "Default", "Abort", 0) = 1
                        If Abort Then Exit Do
                        ' Progress handshake: CmdProg gets "index/outfile", for example
                        ' "3/out/c.png", and the inner loop spins until the caller empties it. The
                        ' caller therefore paces the batch one image at a time.
                        SaveSetting("JaltaTo", "Default", "CmdProg", Index & "/" & OutFile)
                        Do
                            Application.DoEvents()
                        Loop While GetSetting("JaltaTo", "Default", "CmdProg", "") <> ""
                    Loop
                    ' After the list ends or is aborted, the reader is closed and both settings
                    ' are reset. End then stops the process before the single-image code runs.
                    oStreamReader.Close()
                    oStreamReader.Dispose()
                    oStreamReader = Nothing
                    SaveSetting("JaltaTo", "Default", "Abort", 0)
                    SaveSetting("JaltaTo", "Default", "CmdProg", "")
                    End
                End If
            End If
            ' Single image: fields 4–8 give X, Y, W, H and radius, 9 the opacity (0–255), 10
            ' "True" for a circle, 11 NoTip, 12 quality and 13 the batch mode.
            f_X = mars(4)
            f_Y = mars(5)
            f_Width = mars(6)
            f_Height = mars(7)
            f_Radius = mars(8)
            Dim OvalRect As Boolean = mars(10) = "True"
            Opacity = mars(9)
            NoTip = mars(11) = "True"
            Quality = mars(12)
            BatMode = mars(13)
            OverWr = Dir(InFile) = Dir(OutFile)

            CircleOvalCropImage(InFile, f_X, f_Y, f_Width, f_Height, f_Radius, Lic, OutFile, Opacity, OvalRect,
                                NoTip, OverWr)
        ElseIf Mode = 1 Then '第1种模式，圆角转蒙版
            ' Mode 1 follows mode 0 with rounded corners: the same list format and Abort/CmdProg
            ' handshake, but no shape field. MaxCount therefore sits in field 8, and each line's
            ' radius becomes the corner size given to RoundedRect.
            Lic = mars(3)
            BatMode = mars(4)
            Dim f_X As Integer, f_Y As Integer, f_Width As Integer, f_Height As Integer, f_Radius As Integer
            Dim oStreamReader As StreamReader
            Dim MaxCount As Integer
            Dim linesInFile As String() 'InFile OutFile X Y W H Radius
            Dim Index As Integer
            Dim RoundRadius As Integer
            If BatMode = 1 Then '批处理，从文件列表读入
                ListFile = mars(5)
                Opacity = CType(mars(6), Single)
                NoTip = CType(mars(7), Boolean)
                On Error Resume Next
                oStreamReader = New StreamReader(ListFile, System.Text.Encoding.Default, detectEncodingFromByteOrderMarks:=True)
                If Err.Number Then
                    oStreamReader = Nothing
                Else
                    MaxCount = mars(8)

                    SaveSetting("JaltaTo", "Default", "Abort", 0)
                    SaveSetting("JaltaTo", "Default", "CmdProg", "")

                    Do Until oStreamReader.EndOfStream
                        linesInFile = oStreamReader.ReadLine.Trim.Split(ControlChars.Tab)
                        Index += 1
                        InFile = linesInFile(0)
                        On Error Resume Next
                        OutFile = linesInFile(1)
                        If Err.Number Then Exit Do
                        OverWr = Dir(InFile) = Dir(OutFile)
                        f_X = linesInFile(2)
                        f_Y = linesInFile(3)
                        f_Width = linesInFile(4)
                        f_Height = linesInFile(5)
                        f_Radius = linesInFile(6)
                        ' Opacity passes through CInt, so a fractional value such as 127.6 becomes
                        ' 128.
                        RoundConnerCropImage(InFile, f_X, f_Y, f_Width, f_Height, Lic, OutFile, CInt(Opacity), NoTip,
                                             f_Radius, OverWr)
                        Application.DoEvents()

                        Abort = GetSetting("JaltaTo", "Default", "Abort", 0) = 1
                        If Abort Then Exit Do
                        SaveSetting("JaltaTo", "Default", "CmdProg", Index & "/" & OutFile)
                        Do
                            Application.DoEvents()
                        Loop While GetSetting("JaltaTo", "Default", "CmdProg", "") <> ""
                    Loop
                    oStreamReader.Close()
                    oStreamReader.Dispose()
                    oStreamReader = Nothing
                    SaveSetting("JaltaTo", "Default", "Abort", 0)
                    SaveSetting("JaltaTo", "Default", "CmdProg", "")
                    End
                End If
            End If
            f_X = mars(4)
            f_Y = mars(5)
            f_Width = mars(6)
            f_Height = mars(7)
            ' Single image: fields 4–7 give the rectangle, 8 the opacity, 9 NoTip, 10 quality and
            ' 11 the corner radius.
            Opacity = CType(mars(8), Single)
            NoTip = mars(9) = "True"
            Quality = CType(mars(10), Integer)
            RoundRadius = CType(mars(11), Integer)
            OverWr = Dir(InFile) = Dir(OutFile)
            RoundConnerCropImage(InFile, f_X, f_Y, f_Width, f_Height, Lic, OutFile, CInt(Opacity), NoTip, RoundRadius,
                                 OverWr)
        ElseIf Mode = 2 Then '第2种模式,文字转蒙版
            ' Mode 2: field 3 is the license and 4 the text. Fields 5–6 give font name and size,
            ' 7–10 the text box, 11–14 the mask colour and alpha, and 15–18 the style flags
            ' (non-zero sets the style). Field 19 is the JPEG quality and 20 whether the mask
            ' layer is added.
            Lic = mars(3)
            Dim CutOutText As String = mars(4),
                Fontname As String = mars(5),
                Fontsize As Single = mars(6),
                TextX As Integer = mars(7),
                TextY As Integer = mars(8),
                TextW As Integer = mars(9),
                TextH As Integer = mars(10),
                MaskLayerColorRed As Integer = mars(11),
                MaskLayerColorGreen As Integer = mars(12),
                MaskLayerColorBlue As Integer = mars(13),
                MaskLayerAlpha As Integer = mars(14),
                FontBold As Integer = mars(15),
                FontItalic As Integer = mars(16),
                Strikeout As Integer = mars(17),
                FontUnderline As Integer = mars(18),
                JpegQuality As Integer = mars(19),
                AddLayerMask As Integer = mars(20)
            ' ss receives NoTip by reference; it starts at 0, so the disk-full dialog may appear
            ' on a failed save.
            Dim ss As Integer
            CreateMaskTextCutOutImageByAspose(InFile, Lic, CutOutText, Fontname, Fontsize, TextX, TextY, TextW, TextH,
                                          MaskLayerColorRed, MaskLayerColorGreen, MaskLayerColorBlue, MaskLayerAlpha,
                                          Nothing, FontBold, FontItalic, Strikeout,
                                          FontUnderline, OutFile, JpegQuality, AddLayerMask, ss, 0, 0)
        End If
        End
    End Sub

    ''' <summary>
    ''' Builds an animated GIF in one of two ways: in one call from a file list or folder, or frame
    ''' by frame over several calls. The frame-by-frame calls share state through the ByRef AddI,
    ''' bitmap, MaxW, MaxH and MulImages arguments and the AGE field. The first call (AddI = 0)
    ''' opens the encoder on sOutGifFile, and a call with SaveMe set writes any collected frames and
    ''' finishes the file. Frames smaller than the largest one are centred on the background
    ''' stretched to that largest size.
    ''' </summary>
    Function CreateGif(ByVal sOutGifFile As String, ByVal BackCanvas As String, Optional Repeat As Integer = 0, Optional Delay As Integer = 500, Optional InfilesForArray As String = "", Optional InputFile As String = "", Optional InputFold As String = "", Optional ExtType As String = "*", Optional ByRef bitmap As Bitmap = Nothing, Optional ByRef AddI As Integer = 0, Optional IsVLD As Boolean = False, Optional SaveMe As Boolean = True, Optional ByRef NoTip As Boolean = False, Optional MultiImages As Boolean = False, Optional ByRef MaxW As Integer = 0, Optional ByRef MaxH As Integer = 0, Optional ByRef MulImages() As Bitmap = Nothing, Optional OverWrite As Boolean = False, Optional ByRef Suc As Boolean = False, Optional DisposeImageObj As Boolean = False)
        '制作动态GIF图片
        Suc = False
        If AddI = 0 Then
            AGE = Nothing
            AGE = New AnimatedGifEncoder()
            AGE.Start(sOutGifFile)
            AGE.SetDelay(Delay)      '两帧之间间隔
            AGE.SetRepeat(Repeat)     '自动循环
            ' With MultiImages, frames are collected and written only at the end, once the largest
            ' size is known; the array is reset here for a new GIF.
            If MultiImages Then MulImages = Nothing
        End If
        Dim backImage As Image
        If MultiImages = False Then backImage = Image.FromFile(BackCanvas)

        Dim LoadedCount As Long
        Dim x As Integer, y As Integer, w As Integer, h As Integer
        Dim kI As Long
        ' List or folder mode: the list is split on CR LF, or the folder's top level is read
        ' through GetFiles with ExtType. Every frame is loaded before any is written, so the
        ' canvas size is the largest width and the largest height among them.
        If InfilesForArray <> "" Or
                (InputFold <> "" And Dir(InputFold, vbDirectory) <> "") Then '传入文件名列表或文件夹，将所有图片拼成动态图
            Dim InFiles() As String
            If InfilesForArray = "" Then
                InFiles = GetFiles(InputFold, kI, ExtType, False)
            Else
                InFiles = Split(InfilesForArray, ControlChars.CrLf)
            End If
            kI = InFiles.Length
            Dim Imgz(kI - 1) As Image
            Dim i As Long
            ' Without IsVLD the loop stops after index 5, so at most six images are loaded; a
            ' folder of 20 files gives six frames. LoadedCount then replaces kI, so only loaded
            ' images are written.
            For i = 0 To kI - 1
                LoadedCount += 1
                Imgz(i) = Image.FromFile(InFiles(i))
                ' An image that failed to load leaves Imgz(i) Nothing, and Resume Next skips its
                ' size check.
                On Error Resume Next
                If MaxW < Imgz(i).Width Then MaxW = Imgz(i).Width
                On Error Resume Next
                If MaxH < Imgz(i).Height Then MaxH = Imgz(i).Height
                ProgInfos = i & "/" & kI
                Console.WriteLine(i & "/" & kI)
                Application.DoEvents()
                If IsVLD = False And i >= 5 Then Exit For
            Next
            kI = LoadedCount

            Dim tmpZone As Image
            backImage = Image.FromFile(BackCanvas)
            ' The background is stretched to MaxW × MaxH without keeping its aspect ratio.
            backImage = ZoomImg("", MaxW, MaxH, Img:=backImage)

            ' Each frame is centred. With MaxW 400 and a 300-wide frame, x = 50. Assigning the
            ' half to an Integer rounds to even, so a difference of 101 also gives 50.
            For k As Long = 0 To kI - 1
                On Error Resume Next
                w = Imgz(k).Width
                On Error Resume Next
                h = Imgz(k).Height
                x = (MaxW - w) / 2
                y = (MaxH - h) / 2
                ' x Or y is a bitwise Or of the offsets, non-zero when the frame is smaller than
                ' the canvas in either direction. Such a frame is drawn over a clone of the
                ' background; a frame that already fills the canvas is added as it is.
                If x Or y Then
                    tmpZone = backImage.Clone
                    tmpZone = OverlayImgs("", x, y, w, h, "", tmpZone, Imgz(k))
                    AGE.AddFrame(tmpZone)
                    tmpZone.Dispose()
                    tmpZone = Nothing
                Else
                    AGE.AddFrame(Imgz(k))
                End If
                ProgInfos = k & "/" & kI
                Console.WriteLine(k & "/" & kI)
                Application.DoEvents()
            Next
            SaveMe = True
        Else
            ' Frame-by-frame mode with MultiImages: the frame is stored at index AddI, from the
            ' passed bitmap or else from InputFile, and the running maximum size is updated. AddI
            ' counts the stored frames for the final pass.
            If MultiImages = True Then
                ' ReDim Preserve grows the array to AddI + 1 slots and keeps the earlier frames.
                ReDim Preserve MulImages(0 To AddI)
                If bitmap IsNot Nothing Then
                    MulImages(AddI) = bitmap
                Else
                    MulImages(AddI) = Image.FromFile(InputFile)
                End If
                On Error Resume Next
                If MaxW < MulImages(AddI).Width Then MaxW = MulImages(AddI).Width
                On Error Resume Next
                If MaxH < MulImages(AddI).Height Then MaxH = MulImages(AddI).Height
                AddI += 1
            Else
                ' Without MultiImages, a frame goes straight to the encoder, uncentred, but only
                ' when IsVLD is set or AddI has reached 5. The Increment call then raises AddI by
                ' one.
                If IsVLD Or AddI >= 5 Then
                    If bitmap IsNot Nothing Then
                        AGE.AddFrame(bitmap)
                    Else
                        AGE.AddFrame(Image.FromFile(InputFile))
                    End If
                    Math.Max(Threading.Interlocked.Increment(AddI), AddI - 1)
                End If
            End If
        End If
        ' Finishing pass: collected frames are centred on the stretched background as in the list
        ' branch. The encoder is then closed, and GifMake is set to "over", which Form1_Load's
        ' loop and the caller read as done.
        If SaveMe Then
            If MultiImages Then
                backImage = Image.FromFile(BackCanvas)
                backImage = ZoomImg("", MaxW, MaxH, Img:=backImage)
                kI = AddI
                Dim tmpZone As Image
                For k As Long = 0 To kI - 1
                    On Error Resume Next
                    w = MulImages(k).Width
                    On Error Resume Next
                    h = MulImages(k).Height
                    x = (MaxW - w) / 2
                    y = (MaxH - h) / 2
                    If x Or y Then
                        tmpZone = backImage.Clone
                        tmpZone = OverlayImgs("", x, y, w, h, "", tmpZone, MulImages(k))
                        AGE.AddFrame(tmpZone)
                        tmpZone.Dispose()
                        tmpZone = Nothing
                    Else
                        AGE.AddFrame(MulImages(k))
                    End If
                    ProgInfos = k & "/" & kI
                    Console.WriteLine(k & "/" & kI)
                    Application.DoEvents()
                Next
            End If

            ' Finish completes and closes the GIF file; AGE is cleared so the next GIF starts with
            ' a new encoder.
            AGE.Finish()
            AGE = Nothing
            Call SaveSetting("JaltaTo", "Default", "GifMake", "over")
        End If
        Console.WriteLine("Ok!")
    End Function


    ''' <summary>
    ''' Draws OverlayImg (or the picture at ForPic) onto BackgroundImg at x, y, optionally zoomed to
    ''' w × h and faded, and returns BackgroundImg, which it changes in place. CreateGif uses it
    ''' with a cloned background to centre a frame.
    ''' </summary>
    Private Function OverlayImgs(ByVal BackFile As String, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer, ByVal ForPic As String, Optional ByRef BackgroundImg As Bitmap = Nothing, Optional OverlayImg As Bitmap = Nothing, Optional JpegQuality As Integer = 80, Optional SavePath As String = "", Optional ZoomFor As Boolean = False, Optional Opacity As Single = 1.0F, Optional ByRef NoTip As Boolean = False, Optional ToGray As Boolean = False, Optional OverWrite As Boolean = False, Optional DisposeImageObj As Boolean = False, Optional ByRef Suc As Boolean = False, Optional OpacityValue As String = "0-1") As Bitmap '水印叠加
        Suc = False
        Dim bgg As Graphics, ff As Image, zone As Rectangle
        zone.X = x
        zone.Y = y
        zone.Width = w
        zone.Height = h

        ' If no Graphics can be made from the given image, the background is reloaded from
        ' BackFile and drawn on instead.
        If BackgroundImg IsNot Nothing Then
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
        ' ZoomFor stretches the overlay to the zone size first; otherwise the zone's width and
        ' height are not used and the overlay keeps its own size.
        If ZoomFor = True Then
            ff = ZoomImg(ForPic, zone.Width, zone.Height, 0, 255, ff, "", True, JpegQuality, ToGray, Suc, OverWrite)
        End If
        ' Opacity may be on a 0–1 or a 0–255 scale: both 1.0 and 255 count as opaque and take the
        ' plain draw. Any other value goes into Matrix33, which multiplies each overlay pixel's
        ' alpha, so 0.5 halves it.
        If Opacity <> 1.0 And Opacity / 255 <> 1.0 Then
            Dim img_a As ImageAttributes = New ImageAttributes()
            Dim Img_Cm As ColorMatrix = New ColorMatrix()
            Img_Cm.Matrix33 = Opacity
            img_a.SetColorMatrix(Img_Cm, ColorMatrixFlag.Default, ColorAdjustType.Bitmap)
            bgg.DrawImage(ff, New Rectangle(zone.X, zone.Y, ff.Width, ff.Height), 0, 0, ff.Width, ff.Height,
                          GraphicsUnit.Pixel, img_a)
        Else
            bgg.DrawImage(ff, zone.X, zone.Y)
        End If

        ' The save goes through a local copy so that the ByRef result of SaveImageToFile can be
        ' passed back into BackgroundImg.
        If SavePath <> "" Then '保存
            Dim Imagex As Image = BackgroundImg
            SaveImageToFile(Imagex, SavePath, JpegQuality, NoTip, ToGray, Suc, OverWrite, DisposeImageObj)
            BackgroundImg = Imagex
        End If
        ' With DisposeImageObj, the background, the overlay and MyImg are disposed and Nothing is
        ' returned. Otherwise MyImg gets a clone of the result and BackgroundImg itself is
        ' returned.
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

    ''' <summary>
    ''' Lists the files under InputPath, sorted by name without regard to case, and reports their
    ''' count through FileCount. ExtType is either one extension or a list separated by commas,
    ''' semicolons or bars.
    ''' </summary>
    Private Function GetFiles(InputPath As String, ByRef FileCount As Integer, Optional ExtType As String = "*", Optional SearchAllSubFolds As Boolean = True) As String()
        '枚举文件夹下所有文件，可包括子文件夹；多种后缀名可用“,”“;”“|”分隔
        '返回文件数和所有文件列表
        Dim Files() As String = Nothing, aftext As String = ""
        Dim Types As String = ExtType
        Dim Contains As Boolean
        ' A list, or any value with a dot, cannot be one search pattern. Everything is fetched
        ' with "*" and filtered afterwards: "png;jpg" lists every file and keeps those whose
        ' extension is found in the list.
        If Types.Contains(".") Or Types.Contains(",") Or Types.Contains(";") Or Types.Contains("|") Then
            Types = "*" '如果不是单个后缀名，则全部搜索后再过滤文件列表
            Contains = True
            Dim combin As String = Replace(ExtType, ",", "|")
            combin = Replace(combin, ";", "|") '多种输入分隔符转到搜索符
            aftext = aftext & "|"
        ElseIf Not Types.Contains("*") Then
            ' A bare extension becomes a pattern, "png" → "*.png"; a value that already holds "*"
            ' is used as the pattern as it stands.
            Types = "*." & Types '单个不带点的后缀名，如png，搜索所有该后缀的文件
        End If
        If SearchAllSubFolds Then
            Files = Directory.GetFiles(InputPath, Types, SearchOption.AllDirectories)
        Else
            Files = Directory.GetFiles(InputPath, Types, SearchOption.TopDirectoryOnly) '仅搜索顶层目录
        End If
        ' Directory.GetFiles gives no order on Linux; sorted by name as on NTFS, the frames follow the names.
        Array.Sort(Files, StringComparer.OrdinalIgnoreCase)

        ExtType = ExtType.ToLower()
        If Contains Then
            Dim an As String
            Dim files2(-1) As String, times As Integer
            For Each file As String In Files
                ' The test searches the lower-cased list for the lower-cased extension without its
                ' dot, so ".PNG" files match "png;jpg". A file with no extension makes
                ' Substring(1) of an empty string throw here.
                an = GetExtension(file).ToLower().Substring(1)
                If ExtType.Contains(an) Then
                    ReDim Preserve files2(times)
                    files2(times) = file
                    times += 1
                End If
            Next
            ' FileCount is the number kept after filtering, which may be zero.
            FileCount = files2.Length
            Return files2
        Else
            FileCount = Files.Length
            Return Files
        End If
    End Function

    ''' <summary>
    ''' Draws CutOutText as a mask over a background picture with Aspose.Imaging and returns the
    ''' changed Aspose image, saving it when SaveToFile is set. System.Drawing is used first, only
    ''' to read the picture size and to fit the font to the box width TextW. The mask is then built
    ''' on a separate transparent layer and drawn onto the loaded background.
    ''' </summary>
    Private Function CreateMaskTextCutOutImageByAspose(ByVal BackImageFile As String, ByVal LicenseFile As String, ByVal CutOutText As String, ByVal Fontname As String, ByVal Fontsize As Single, ByVal TextX As Integer, ByVal TextY As Integer, Optional TextW As Integer = 0, Optional TextH As Integer = 0, Optional MaskLayerColorRed As Integer = 255, Optional MaskLayerColorGreen As Integer = 255, Optional MaskLayerColorBlue As Integer = 255, Optional MaskLayerAlpha As Integer = 255, Optional ByRef BackImg As Aspose.Imaging.Image = Nothing, Optional FontBold As Integer = 0, Optional FontItalic As Integer = 0, Optional Strikeout As Integer = 0, Optional FontUnderline As Integer = 0, Optional SaveToFile As String = "", Optional JpegQuality As Integer = 80, Optional AddLayerMask As Integer = 1, Optional ByRef NoTip As Integer = 0, Optional ToGray As Integer = 0, Optional TrueCut As Integer = 0) As Aspose.Imaging.Image '使用aspose创建文字遮照，不涉及更改背景图的色彩，透明度
        If AppPath = "" Then AppPath = GetDirectoryName(Windows.Forms.Application.ExecutablePath)
        Dim oBitmap As System.Drawing.Image, BackImageExt As String = GetExtension(BackImageFile)
        If BackImageFile <> "" Then
            On Error Resume Next
            oBitmap = System.Drawing.Image.FromFile(BackImageFile) '从文件加载图片
            ' On error 5 the picture is copied into the program folder as TextCutout plus its
            ' extension and loaded from there; that copy is deleted once the size is known.
            If Err.Number = 5 Then
                On Error Resume Next
                FileCopy(BackImageFile, AppPath & "\TextCutout" & BackImageExt)
                On Error Resume Next
                oBitmap = System.Drawing.Image.FromFile(AppPath & "\TextCutout" & BackImageExt) '从文件加载图片
            End If
        ElseIf BackImg IsNot Nothing Then
            BackImg.Save(AppPath & "\Tmp.bmp")
            oBitmap = Bitmap.FromFile(AppPath & "\Tmp.bmp")
        End If
        Dim oGraphics As Graphics = Graphics.FromImage(oBitmap)
        Dim Fnt As FontStyle
        If FontBold <> 0 Then Fnt = FontStyle.Bold
        If FontItalic <> 0 Then Fnt = Fnt Or FontStyle.Italic
        If Strikeout <> 0 Then Fnt = Fnt Or FontStyle.Strikeout
        If FontUnderline <> 0 Then Fnt = Fnt Or FontStyle.Underline
        Dim font As System.Drawing.Font = New System.Drawing.Font(Fontname, Fontsize, Fnt)
        ' The text is measured at the given size, and the size is scaled so the measured width
        ' equals TextW: size 20 measuring 200 wide with TextW 300 becomes 30. The text is then
        ' measured again at the new size for the drawing box.
        Dim TextSize As SizeF = oGraphics.MeasureString(CutOutText, font)
        Fontsize = Fontsize * TextW / TextSize.Width
        font = New System.Drawing.Font(Fontname, Fontsize, Fnt)
        TextSize = oGraphics.MeasureString(CutOutText, font)
        oGraphics.Dispose()
        oGraphics = Nothing
        font.Dispose()
        font = Nothing

        ' Only the width and height are kept. The System.Drawing image is released and the
        ' temporary copies removed before Aspose opens the file.
        Dim w As Integer = oBitmap.Width,
            h As Integer = oBitmap.Height
        oBitmap.Dispose()
        oBitmap = Nothing
        On Error Resume Next
        Kill(AppPath & "\TextCutout" & BackImageExt)
        On Error Resume Next
        Kill(AppPath & "\Tmp.bmp")

        ' The license is applied before the Aspose load. A caller-supplied BackImg is drawn on
        ' directly and no license is set.
        If BackImg Is Nothing Then
            Dim license As Aspose.Imaging.License = New Aspose.Imaging.License()
            license.SetLicense(LicenseFile)
            On Error Resume Next
            BackImg = Aspose.Imaging.Image.Load(BackImageFile)
            If Err.Number = 5 Then
                If AppPath = "" Then AppPath = GetDirectoryName(Windows.Forms.Application.ExecutablePath)
                BackImageExt = GetExtension(BackImageFile)
                On Error Resume Next
                FileCopy(BackImageFile, AppPath & "\TextCutout" & BackImageExt)
                On Error Resume Next
                BackImg = Aspose.Imaging.Image.Load(AppPath & "\TextCutout" & BackImageExt)
            End If
        End If

        ' The mask layer is a w × h grayscale-with-alpha PNG backed by a memory stream and cleared
        ' to transparent.
        Dim options As Aspose.Imaging.ImageOptions.PngOptions = New Aspose.Imaging.ImageOptions.PngOptions()
        options.ColorType = Aspose.Imaging.FileFormats.Png.PngColorType.GrayscaleWithAlpha
        options.Source = New Aspose.Imaging.Sources.StreamSource(New IO.MemoryStream())
        ' If the System.Drawing pass left no width, the Aspose image supplies the size.
        If w = 0 Then
            w = BackImg.Width
            h = BackImg.Height
        End If
        Dim bmp As Aspose.Imaging.Image = Aspose.Imaging.Image.Create(options, w, h)
        Dim graphic As New Aspose.Imaging.Graphics(bmp)
        graphic.Clear(Aspose.Imaging.Color.Transparent)
        Dim fig As Aspose.Imaging.Figure = New Aspose.Imaging.Figure()

        '文字遮照开始，使用aspose的Imaging功能
        Dim FontStyles As Aspose.Imaging.FontStyle
        If FontBold <> 0 Then FontStyles = Aspose.Imaging.FontStyle.Bold
        If FontItalic <> 0 Then FontStyles = FontStyles Or Aspose.Imaging.FontStyle.Italic
        If Strikeout <> 0 Then FontStyles = FontStyles Or Aspose.Imaging.FontStyle.Strikeout
        If FontUnderline <> 0 Then FontStyles = FontStyles Or Aspose.Imaging.FontStyle.Underline
        ' The Aspose font repeats the style flags and the fitted size. The text box starts at
        ' TextX, TextY with the re-measured width and height.
        Dim AsposeFace As Aspose.Imaging.Font = New Aspose.Imaging.Font(Fontname, Fontsize, FontStyles),
            rect As Aspose.Imaging.Rectangle =
                New Aspose.Imaging.Rectangle(TextX, TextY, CType(TextSize.Width, Integer), CType(TextSize.Height, Integer)),
            stringFormat As Aspose.Imaging.StringFormat = New Aspose.Imaging.StringFormat()
        fig.AddShape(New Aspose.Imaging.Shapes.TextShape(CutOutText, rect, AsposeFace, stringFormat))

        ' When AddLayerMask is non-zero, a rectangle covering the whole layer joins the text shape
        ' in one figure, and the path is filled once with the ARGB mask colour. With AddLayerMask
        ' 0 the layer stays transparent and the text shape is not drawn.
        If AddLayerMask Then '添加背景遮罩层
            fig.AddShape(New Aspose.Imaging.Shapes.RectangleShape(New Aspose.Imaging.RectangleF(0.0F, 0.0F, w, h)))
            Dim path = New Aspose.Imaging.GraphicsPath()
            Dim c As Aspose.Imaging.Color = Aspose.Imaging.Color.FromArgb(MaskLayerAlpha, MaskLayerColorRed, MaskLayerColorGreen, MaskLayerColorBlue)
            path.AddFigure(fig)
            graphic.FillPath(New Aspose.Imaging.Brushes.SolidBrush(c), path)
        End If

        Dim Folder As String = Environ("temp")
        ' The layer is drawn over the background at 0,0; its size was taken from the same picture.
        graphic = New Aspose.Imaging.Graphics(BackImg)
        graphic.DrawImage(bmp, 0, 0)
        If SaveToFile <> "" Then
            ' Error 61 is VB's disk-full error. The save is retried while the user picks retry in
            ' ShowDiskFullReport, and the first character of SaveToFile is passed as the drive
            ' letter.
            Do
                On Error Resume Next
                BackImg.Save(SaveToFile)
                If Err.Number = 61 And Not NoTip Then If ShowDiskFullReport(SaveToFile.Substring(0, 1), NoTip) Then Exit Do
            Loop While Err.Number = 61 And Not NoTip
        End If
        graphic = Nothing

        Return BackImg
    End Function

    ''' <summary>
    ''' Builds a closed rounded-rectangle path from four 90° arcs, each inside a radius × radius
    ''' square at one corner. Closing the figure joins the arcs with the straight edges.
    ''' </summary>
    Private Function RoundedRect(x As Integer, y As Integer, width As Integer, height As Integer, radius As Integer) As Aspose.Imaging.GraphicsPath
        '生成圆角矩形路径
        Dim tmpRect As New Aspose.Imaging.Rectangle(x, y, radius, radius)
        Dim path As New Aspose.Imaging.GraphicsPath
        '左上角圆弧
        Dim ArcShape As Aspose.Imaging.Shapes.ArcShape = New Aspose.Imaging.Shapes.ArcShape(tmpRect, 180, 90)

        Dim fig As New Aspose.Imaging.Figure
        fig.AddShape(ArcShape)

        '右上角圆弧
        tmpRect.X = x + width - radius
        ArcShape = New Aspose.Imaging.Shapes.ArcShape(tmpRect, 270, 90)
        fig.AddShape(ArcShape)

        '右下角圆弧
        tmpRect.Y = y + height - radius
        ArcShape = New Aspose.Imaging.Shapes.ArcShape(tmpRect, 0, 90)
        fig.AddShape(ArcShape)

        '左下角圆弧
        tmpRect.X = x
        ArcShape = New Aspose.Imaging.Shapes.ArcShape(tmpRect, 90, 90)
        fig.AddShape(ArcShape)

        fig.IsClosed = True
        path.AddFigure(fig)

        Return path
    End Function

    ''' <summary>
    ''' Cuts the rectangle CropX, CropY, CropW × CropH out of InputFile, optionally fades it, and
    ''' writes it to SavetoFile as a PNG. In the PNG only the inscribed ellipse or circle is visible
    ''' and the rest is transparent. The crop is made with System.Drawing and reaches Aspose.Imaging
    ''' through a bitmap file in the program folder.
    ''' </summary>
    Private Function CircleOvalCropImage(ByVal InputFile As String, ByVal CropX As Integer, ByVal CropY As Integer, ByVal CropW As Integer,
                                         ByVal CropH As Integer, ByVal Radius As Integer, ByVal LicenseFile As String, Optional ByVal SavetoFile As String = "", Optional ByVal Opacity As Integer = 255, Optional ByVal IsCircle As Boolean = False, Optional ByRef NoTip As Boolean = False, Optional OverWr As Boolean = False) As Boolean
        '将指定文件图像的区域裁剪成圆或椭圆，Cropx/cropy左上角坐标，w,h裁剪后的宽高，可设透明度
        If AppPath = "" Then AppPath = Directory.GetCurrentDirectory()
        '首先裁出区域，然后创建一个具有相同大小的图像作为剪切层
        Dim IamgeSource As String = AppPath & "/CustomShapeCut.bmp", Region As New Rectangle(CropX, CropY, CropW, CropH)
        Dim OldBitmap As Bitmap = Image.FromFile(InputFile)
        Dim Newbitmap As Bitmap = New Bitmap(Region.Width, Region.Height)
        '创建一个画布
        Dim graph As Graphics = Graphics.FromImage(Newbitmap)
        '将图片画在画布上
        graph.DrawImage(OldBitmap, New Rectangle(0, 0, Region.Width, Region.Height), Region, GraphicsUnit.Pixel)
        On Error Resume Next
        OldBitmap.Dispose()
        OldBitmap = Nothing

        ' Opacity is on the 0–255 scale, so 128 multiplies each pixel's alpha by about 0.5.
        ' SetOpacity disposes the bitmap it receives and returns a new one.
        If Opacity < 255 Then Newbitmap = SetOpacity("", Newbitmap, Opacity)
        Newbitmap.Save(IamgeSource)
        Newbitmap.Dispose() : Newbitmap = Nothing
        Dim license As Aspose.Imaging.License = New Aspose.Imaging.License()
        On Error Resume Next
        license.SetLicense(LicenseFile)
        Dim tosaveImage As Aspose.Imaging.Image = Aspose.Imaging.Image.Load(IamgeSource)
        ' The output PNG keeps the full crop size even when IsCircle narrows the ellipse below.
        Dim cutImage As Aspose.Imaging.FileFormats.Png.PngImage = New Aspose.Imaging.FileFormats.Png.PngImage(CropW, CropH, Aspose.Imaging.FileFormats.Png.PngColorType.TruecolorWithAlpha),
            graph1 As Aspose.Imaging.Graphics = New Aspose.Imaging.Graphics(cutImage)

        graph1.Clear(Aspose.Imaging.Color.Transparent)

        Dim path2 As New Aspose.Imaging.GraphicsPath()
        Dim fig2 As New Aspose.Imaging.Figure()
        Dim OvalShape2 As Aspose.Imaging.Shapes.EllipseShape
        ' For a circle, a crop wider than tall is reduced to a CropH square. A 300 × 200 crop
        ' gives a 200-wide circle at the left and a 100-pixel transparent strip on the right. A
        ' crop taller than wide is left as an ellipse.
        If IsCircle Then
            If CropW > CropH Then CropW = CropH
        End If
        OvalShape2 =
            New Aspose.Imaging.Shapes.EllipseShape(New Aspose.Imaging.RectangleF(0.0F, 0.0F, CropW, CropH))
        fig2.AddShape(OvalShape2)

        path2.AddFigure(fig2)
        ' Clipping to the ellipse region makes the image drawn next appear only inside it; the
        ' cleared pixels outside stay transparent.
        graph1.Clip = New Aspose.Imaging.Region(path2)
        graph1.DrawImage(tosaveImage, New Aspose.Imaging.Point(0, 0))

        Dim options As Aspose.Imaging.ImageOptions.PngOptions = New Aspose.Imaging.ImageOptions.PngOptions
        options.ColorType = Aspose.Imaging.FileFormats.Png.PngColorType.GrayscaleWithAlpha
        ' The second assignment replaces the first, so the PNG is written as true colour with
        ' alpha.
        options.ColorType = Aspose.Imaging.FileFormats.Png.PngColorType.TruecolorWithAlpha

        ' When OverWr is set, the PNG goes to Tmp.png in the program folder first and is copied
        ' over SavetoFile afterwards.
        If OverWr Then IamgeSource = AppPath & "/Tmp.png"
        ' The save repeats only on error 61 while NoTip is False. It stops when ShowDiskFullReport
        ' returns True or sets NoTip.
        Do
            If OverWr Then
                On Error Resume Next
                cutImage.Save(IamgeSource, options)
            Else
                On Error Resume Next
                cutImage.Save(SavetoFile, options)
            End If
            If Err.Number = 61 And Not NoTip Then
                If ShowDiskFullReport(SavetoFile.Substring(0, 1), NoTip) Then Exit Do
            End If
        Loop While Err.Number = 61 And Not NoTip
        tosaveImage.Dispose()
        tosaveImage = Nothing
        If OverWr Then
            On Error Resume Next
            FileCopy(IamgeSource, SavetoFile)
        End If
    End Function '自定义形状剪切

    ''' <summary>
    ''' Cuts the rectangle CropX, CropY, CropW × CropH of InputFile to a rounded rectangle (corners from
    ''' RoundedRect) on a transparent PNG, as CircleOvalCropImage does for the ellipse.
    ''' </summary>
    Private Function RoundConnerCropImage(ByVal InputFile As String, ByVal CropX As Integer, ByVal CropY As Integer, ByVal CropW As Integer,
                                          ByVal CropH As Integer, ByVal LicenseFile As String, Optional ByVal SavetoFile As String = "", Optional ByVal Opacity As Integer = 255, Optional ByRef NoTip As Boolean = False, Optional ByVal Radius As Integer = 20, Optional OverWr As Boolean = False) As Boolean
        ' Follows the same steps as CircleOvalCropImage. The Resume Next set after the crop stays
        ' active for the rest of the method, so license and save errors do not stop it.
        If AppPath = "" Then AppPath = Directory.GetCurrentDirectory()
        Dim IamgeSource As String = AppPath & "/CustomShapeCut.bmp", Region As New Rectangle(CropX, CropY, CropW, CropH)
        Dim OldBitmap As Bitmap = Image.FromFile(InputFile)
        Dim Newbitmap As Bitmap = New Bitmap(Region.Width, Region.Height)
        Dim graph As Graphics = Graphics.FromImage(Newbitmap)
        graph.DrawImage(OldBitmap, New Rectangle(0, 0, Region.Width, Region.Height), Region, GraphicsUnit.Pixel)
        On Error Resume Next
        OldBitmap.Dispose()
        OldBitmap = Nothing
        If Opacity < 255 Then Newbitmap = SetOpacity("", Newbitmap, Opacity)
        Newbitmap.Save(IamgeSource)
        Newbitmap.Dispose() : Newbitmap = Nothing
        Dim license As Aspose.Imaging.License = New Aspose.Imaging.License()
        license.SetLicense(LicenseFile)
        Dim tosaveImage As Aspose.Imaging.Image = Aspose.Imaging.Image.Load(IamgeSource)
        Dim cutImage As Aspose.Imaging.FileFormats.Png.PngImage = New Aspose.Imaging.FileFormats.Png.PngImage(CropW, CropH, Aspose.Imaging.FileFormats.Png.PngColorType.TruecolorWithAlpha),
            graph1 As Aspose.Imaging.Graphics = New Aspose.Imaging.Graphics(cutImage)
        graph1.Clear(Aspose.Imaging.Color.Transparent)
        ' The clip is RoundedRect over the whole crop, so Radius is the side of each corner
        ' square; Radius 20 rounds each corner with an arc of radius 10.
        graph1.Clip = New Aspose.Imaging.Region(RoundedRect(0, 0, CropW, CropH, Radius))
        graph1.DrawImage(tosaveImage, New Aspose.Imaging.Point(0, 0))
        Dim options As Aspose.Imaging.ImageOptions.PngOptions = New Aspose.Imaging.ImageOptions.PngOptions
        options.ColorType = Aspose.Imaging.FileFormats.Png.PngColorType.TruecolorWithAlpha
        If OverWr Then IamgeSource = AppPath & "/Tmp.png"
        Do
            If OverWr Then
                On Error Resume Next
                cutImage.Save(IamgeSource, options)
            Else
                On Error Resume Next
                cutImage.Save(SavetoFile, options)
            End If
            If Err.Number = 61 And Not NoTip Then
                If ShowDiskFullReport(SavetoFile.Substring(0, 1), NoTip) Then Exit Do
            End If
        Loop While Err.Number = 61 And Not NoTip
        tosaveImage.Dispose()
        tosaveImage = Nothing
        If OverWr Then
            On Error Resume Next
            FileCopy(IamgeSource, SavetoFile)
        End If
    End Function '圆角剪切

    ''' <summary>
    ''' Opens explorer.exe on the root of drive DiskPath and asks the user what to do. It returns
    ''' False only for Yes, which makes the calling save loops retry. Any other answer returns True
    ''' and ends the loop, and No also sets NoTip so later saves in the run stop asking.
    ''' </summary>
    Private Function ShowDiskFullReport(DiskPath As String, ByRef NoTip As Boolean) As Boolean
        Shell("explorer.exe " & DiskPath & ":\", AppWinStyle.NormalFocus)
        Dim Answer As MsgBoxResult = MsgBox(DiskPath & "盘空间不足，请释放空间后重试保存！" & vbCrLf & "是——重试" & vbCrLf & "否——取消，本消息下次不再提示" & vbCrLf & "取消——本消息下次继续提示",
                           MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question Or MsgBoxStyle.Critical Or MsgBoxStyle.OkCancel, "消息")
        If Answer <> MsgBoxResult.Yes Then '是——重试
            If Answer = MsgBoxResult.No Then NoTip = True
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns a copy of the image (SrcImg, or the file sFile) with every pixel's alpha multiplied
    ''' by Opacity / 255, or saves it when SavePath is set. The source bitmap is disposed, so a
    ''' caller passing SrcImg must use the returned image in its place.
    ''' </summary>
    Function SetOpacity(ByVal sFile As String, Optional ByRef SrcImg As Bitmap = Nothing,
                        Optional ByVal Opacity As Single = 255.0F, Optional ByVal SavePath As String = "",
                        Optional ByVal ResaveAsNonPngFile As String = "", Optional ByRef NoTip As Boolean = True,
                        Optional OpacityValue As String = "0-255") As Bitmap
        Dim myClone As Bitmap
        If SrcImg Is Nothing Then
            myClone = Bitmap.FromFile(sFile)
        Else
            myClone = SrcImg
        End If

        Opacity /= 255
        Dim bmpData2 As BitmapData = New BitmapData(),
            bmp2 As Bitmap = New Bitmap(myClone),
            rect As Rectangle = New Rectangle(0, 0, myClone.Width, myClone.Height)
        bmpData2 = bmp2.LockBits(rect, ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
        ' VB array bounds are inclusive, so the buffer has Stride × Height + 1 bytes. The copies
        ' move Length − 1 bytes, exactly Stride × Height.
        Dim rgbValues(bmpData2.Stride * bmpData2.Height) As Byte

        Dim nValue As Double = 0
        System.Runtime.InteropServices.Marshal.Copy(bmpData2.Scan0, rgbValues, 0, rgbValues.Length - 1)

        ' In 32bppArgb memory each pixel is four bytes B, G, R, A, so i + 3 is alpha; alpha 255
        ' with Opacity 128 becomes 255 × 128/255 = 128. CType to Byte rounds. An Opacity above 255
        ' can push the value past 255, and the conversion then raises an overflow.
        For i As Integer = 0 To rgbValues.Length - 4 Step 4
            nValue = CType(rgbValues(i + 3), Double)
            nValue *= Opacity
            rgbValues(i + 3) = CType(nValue, Byte)
        Next
        System.Runtime.InteropServices.Marshal.Copy(rgbValues, 0, bmpData2.Scan0, rgbValues.Length - 1)

        bmp2.UnlockBits(bmpData2)


        myClone.Dispose()
        myClone = Nothing

        If SavePath <> "" Then '保存
            Dim lef As String = SavePath.Substring(0, 1),
                Ex As String = GetExtension(SavePath).ToLower(),
                foldpath As String = GetDirectoryName(SavePath)

            ' The save is retried on error 61 like the other save loops.
            Do
                On Error Resume Next
                bmp2.Save(SavePath)
                If Err.Number = 61 And Not NoTip Then
                    If ShowDiskFullReport(lef, NoTip) Then Exit Do
                ElseIf Err.Number = 0 AndAlso ResaveAsNonPngFile <> "" Then '文件保存成功且需要另存为其他文件名
                    bmp2.Dispose()
                    bmp2 = Nothing
                    bmp2 = Bitmap.FromFile(SavePath)
                    bmp2.Save(ResaveAsNonPngFile)
                    bmp2.Dispose()
                    bmp2 = Nothing
                    On Error Resume Next
                    Kill(SavePath)
                End If
            Loop While Err.Number = 61 And Not NoTip
            bmp2.Dispose()

            bmp2 = Nothing
        Else
            ' Without SavePath the edited copy is returned; with it, the copy is disposed and the
            ' result is Nothing.
            Return bmp2
        End If
    End Function

    ''' <summary>
    ''' Writes GenerateCount altered copies of sFile, each built from a fresh load of the source.
    ''' The steps run in order: random crop, random aspect change, faint full-size logo, text
    ''' watermark, random logo watermark, each optional. Copies go to OutPath/name/name-1.ext,
    ''' name-2.ext and so on; with NoNewFold a single copy named like the source goes straight into
    ''' OutPath. Progress is printed as "generated/total" lines, then "Ok!".
    ''' </summary>
    Private Function PicDeplicate(sFile As String,
                                  OutPath As String, SaveExt As String, GenerateCount As Integer,
                                  Optional RndCropAndResized As Boolean = True, Optional ResizeWH As Boolean = False,
                                  Optional OverlayPng As String = "", Optional RndOpacityText As String = "",
                                  Optional Fontname As String = "微软雅黑", Optional Fontsize As Integer = 40,
                                  Optional Alpha As Integer = 230, Optional SpreadText As Boolean = False,
                                  Optional RndOpacityLogo As String = "", Optional SpreadLogo As Boolean = False,
                                  Optional AddNoise As Boolean = False, Optional Quality As Integer = 80,
                                  Optional ByRef NoTip As Boolean = False, Optional TextRotateAngle As Single = -30.0,
                                  Optional NoNewFold As Boolean = False, Optional TextAlphaTip As String = "0全透明，255不透明",
                                  Optional PicAlphaTip As String = "0完全透明，1完全不透明") As Boolean
        '输入处理文件名，随机裁剪、缩放、加水印后生成多张图片
        Dim Generated As Integer
        Dim FileNameNoExt As String
        FileNameNoExt = GetFileNameWithoutExtension(sFile)
        If Not NoNewFold Then
            OutPath &= "/" & FileNameNoExt
            CreateDirectory(OutPath)
        End If

        Dim ImageZone As Bitmap,
            w As Integer,
            h As Integer
        Dim CanvasRadio As Single

        Dim x As Integer,
            y As Integer,
            w1 As Integer,
            h1 As Integer
        Dim K As Integer
        Do
            ImageZone = System.Drawing.Image.FromFile(sFile)
            w = ImageZone.Width
            h = ImageZone.Height
            CanvasRadio = CSng(w / h)

            ' The crop drops 1–30 pixels at the left and top and up to about 30 more at the right
            ' and bottom, then CropImage stretches it back to full size. With w 800, x 10 and a
            ' Rnd of 0.5, w1 = CInt(774.5) = 774.
            If RndCropAndResized Then '如果需要随机裁剪和缩放
                x = CInt(1 + (29 * Rnd))
                y = CInt(1 + (29 * Rnd))
                w1 = CInt(w - x - 1 - (29 * Rnd))
                h1 = CInt(h - y - 1 - (29 * Rnd))
                ImageZone = CropImage("", x, y, w1, h1, ImageZone, ResizedToOriginalWH:=True, DisposeImg:=False)
            End If

            ' The width/height ratio moves by up to 0.1 either way and the width follows at the
            ' same height: 800 × 600 (1.333) with 0.05 added becomes 1.383, so w = 830. A scale of
            ' exactly 0 is lifted to 0.005, so the ratio always changes.
            If ResizeWH Then '设置随机宽高比
                Randomize(Now.Ticks)
                Dim RndScale = CSng(0.1 * Rnd())
                If RndScale = 0 Then RndScale = 0.005
                Dim a As Integer = CInt(Rnd() * 10)
                If a Mod 2 = 0 Then
                    CanvasRadio += RndScale
                Else
                    CanvasRadio -= RndScale
                End If
                w = CInt(h * CanvasRadio)
                ImageZone = ZoomImg("", w, h, Img:=ImageZone)
            End If

            If OverlayPng <> "" Then '加logo
                Dim Logo As Bitmap = Bitmap.FromFile(OverlayPng)
                Dim LogoWidth As Integer = Logo.Width,
                    LogoHeight As Integer = Logo.Height

                ' OverlayPicsByOpacity disposes both images it is given and returns a new bitmap,
                ' so ImageZone must take the result. Here the logo is stretched over the whole
                ' w-by-h picture at 0.02 opacity.
                ImageZone = OverlayPicsByOpacity("", "", 0, 0, w, h, 0, 0, LogoWidth, LogoHeight, BackImg:=ImageZone, ForImg:=Logo,
                                     Opacity:=0.02F)

                Logo.Dispose()
                Logo = Nothing
            End If
            If RndOpacityText <> "" Then '文字水印
                ' Text alpha below 15 is raised to 15.
                Dim tAlpha As Single = Alpha
                If tAlpha < 15 Then tAlpha = 15
                ' Tiling: the bold text is measured once and printed on a grid that steps by its
                ' size. Both loops include their end value, so an 800 × 600 picture with 200 × 50
                ' text gets 5 × 13 = 65 prints. Lines, Round(48.5) = 48 by banker's rounding, is
                ' only the estimate shown in progress.
                If SpreadText Then '多行平铺文字
                    Dim g As Graphics = Graphics.FromImage(ImageZone),
                        Fnt As FontStyle

                    Fnt = Fnt Or FontStyle.Bold
                    Dim font = New System.Drawing.Font(Fontname, Fontsize, Fnt), TextSize As SizeF = g.MeasureString(RndOpacityText, font)

                    Dim w3 As Integer = CInt(TextSize.Width), h3 As Integer = CInt(TextSize.Height)
                    Dim Lines As Integer = CInt(Math.Round((h / h3 * (w / w3)) + 0.5, 0))

                    y = 0
                    For j As Integer = 0 To CInt(h / h3)
                        x = 0
                        For i As Integer = 0 To CInt(w / w3) '横
                            K += 1
                            ' PrintText draws in black at alpha tAlpha, bold, rotated by
                            ' TextRotateAngle, with NoTip True; it draws on ImageZone itself and
                            ' returns it.
                            ImageZone = PrintText("", RndOpacityText, x, y, Fontname, Fontsize, 0, 0, 0, CInt(tAlpha), False, True,
                                                  False, False, False, 0, 0, 0, 0, CInt(tAlpha), False, CInt(tAlpha),
                                                  0, 0, 0, TextRotateAngle, ImageZone, True)

                            Console.WriteLine(K & "/" & Lines & "；" & Generated & "/" & GenerateCount)
                            Application.DoEvents()
                            x += w3
                        Next
                        y += h3
                    Next

                Else
                    ' A single print starts at a random point within the first 90% of the width
                    ' and height, so it can still run past the edge.
                    x = CInt(w * 0.9 * Rnd())
                    y = CInt(h * 0.9 * Rnd())

                    ImageZone = PrintText("", RndOpacityText, x, y, Fontname, Fontsize, 0, 0, 0, CInt(tAlpha), False, True, False,
                                          False, False, 0, 0, 0, 0, CInt(tAlpha), False, CInt(tAlpha), 0, 0,
                                          0, TextRotateAngle, ImageZone, True)
                End If
            End If

            If RndOpacityLogo <> "" Then '叠加logo水印，随机位置
                Dim LogoImage As Bitmap = Image.FromFile(RndOpacityLogo)
                Dim w2 As Integer = LogoImage.Width, h2 As Integer = LogoImage.Height
                ' Alpha (0–255) becomes the 0–1 factor OverlayPicsByOpacity expects: 230 gives
                ' about 0.90.
                Dim LogoAlpha As Single = CSng(Alpha / 255)
                Dim info As String = Generated & "/" & GenerateCount

                ' The random position keeps a smaller logo inside the picture; a logo larger than
                ' the picture gets a negative offset.
                x = CInt((w - w2) * Rnd())
                y = CInt((h - h2) * Rnd())

                ImageZone = OverlayPicsByOpacity("", "", x, y, w2, h2, 0, 0, w2, h2, BackImg:=ImageZone, ForImg:=LogoImage,
                                                 Opacity:=LogoAlpha, Savepath:="",
                                                 SpreadMulWater:=SpreadLogo, OpacityTip:=info)

                LogoImage.Dispose()
                LogoImage = Nothing
            End If
            ' With NoNewFold the one copy takes the source's base name. Otherwise Generated is
            ' raised first, so numbering starts at 1.
            If NoNewFold Then
                SaveImageToFile(ImageZone, OutPath & "/" & FileNameNoExt & "." & SaveExt,
                                                          Quality,
                                                          NoTip, ToGray:=False, DisposeImageObj:=True)
            Else
                Generated += 1
                SaveImageToFile(ImageZone, OutPath & "/" & FileNameNoExt & "-" & Generated & "." & SaveExt,
                                                          Quality,
                                                          NoTip, ToGray:=False, DisposeImageObj:=True)
            End If

            On Error Resume Next
            ImageZone.Dispose()
            ImageZone = Nothing
            Application.DoEvents()

            If NoNewFold Then Console.WriteLine("Ok!") Else Console.WriteLine(Generated & "/" & GenerateCount)
        Loop While Generated < GenerateCount And Not NoNewFold


        Console.WriteLine("Ok!")

    End Function
    ''' <summary>
    ''' Copies the w × h area at x, y of SrcImage (or the file sFile) into a new 32-bit bitmap,
    ''' optionally stretches it back to the source size and saves it. The result replaces SrcImage
    ''' through ByRef. It is returned unless DisposeImg is set, in which case it is disposed and
    ''' Nothing is returned.
    ''' </summary>
    Private Function CropImage(ByVal sFile As String, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer, Optional ByRef SrcImage As Image = Nothing, Optional ResizeW As Integer = 0, Optional ResizeH As Integer = 0, Optional SaveToFile As String = "", Optional ResizedToOriginalWH As Boolean = False, Optional Quality As Integer = 80, Optional ToGray As Boolean = False, Optional ByRef NoTip As Boolean = False, Optional OverWr As Boolean = False, Optional DisposeImg As Boolean = True) As Bitmap '裁剪图片,返回裁剪后的图
        If sFile <> "" And SrcImage Is Nothing Then SrcImage = Image.FromFile(sFile)
        '原图尺寸
        Dim SrcW As Integer = SrcImage.Width, SrcH As Integer = SrcImage.Height
        Dim Suc As Boolean
        '裁剪生成图片的大小
        Dim bmpOut As New Bitmap(w, h, PixelFormat.Format32bppArgb)
        Dim g As Graphics = Graphics.FromImage(bmpOut)
        Try
            g.DrawImage(SrcImage, New Rectangle(0, 0, w, h),
                        New Rectangle(x, y, w, h), GraphicsUnit.Pixel) '从x,y开始画到结束的宽高为w,h
            ' Stretching back to SrcW × SrcH does not keep the crop's aspect ratio.
            If ResizedToOriginalWH Then '缩放回原图宽高
                bmpOut = ZoomImg("", SrcW, SrcH, Img:=bmpOut, DisposeImageObj:=DisposeImg)
            End If

            If SaveToFile <> "" Then SaveImageToFile(bmpOut, SaveToFile, Quality,
                                                     NoTip, ToGray, Suc, OverWr, True)
        Finally
            If Not (g Is Nothing) Then g.Dispose()
        End Try

        SrcImage = DirectCast(bmpOut.Clone(), System.Drawing.Bitmap)
        bmpOut.Dispose()

        bmpOut = Nothing

        If DisposeImg Then
            SrcImage.Dispose() : SrcImage = Nothing
        Else
            Return SrcImage
        End If
    End Function

    ''' <summary>
    ''' Draws ForImg (or ForPic) over a copy of BackImg (or BackPic) with its alpha scaled by
    ''' Opacity (0–1). The overlay goes either once, from the source rectangle ForX, ForY, ForW,
    ''' ForH into BackX, BackY, BackW, BackH, or tiled over the whole picture. The new bitmap is
    ''' returned and also stored in BackImg and MyImg.
    ''' </summary>
    Private Function OverlayPicsByOpacity(ByVal BackPic As String, ByVal ForPic As String, ByVal BackX As Integer,
                                          ByVal BackY As Integer, ByVal BackW As Integer, ByVal BackH As Integer,
                                          ByVal ForX As Integer, ByVal ForY As Integer, ByVal ForW As Integer,
                                          ByVal ForH As Integer, Optional JpegQuality As Integer = 80, Optional ByRef BackImg As Bitmap = Nothing, Optional ForImg As Bitmap = Nothing,
                                          Optional ByVal Opacity As Single = 0.5F, Optional Savepath As String = "",
                                          Optional ByRef NoTip As Boolean = False, Optional ToGray As Boolean = False,
                                          Optional ByRef SpreadMulWater As Boolean = False,
                                          Optional OpacityTip As String = "0.00完全全透明，1.00完全不透明") As Bitmap
        Dim bgBitmap As Bitmap

        If BackImg IsNot Nothing Then
            bgBitmap = BackImg
        Else
            bgBitmap = Image.FromFile(BackPic)
        End If
        Dim fzBitmap As Bitmap
        Dim bgGraphics As Graphics, img_a As ImageAttributes, Img_Cm As ColorMatrix

        If ForImg Is Nothing Then
            fzBitmap = Image.FromFile(ForPic)
        Else
            fzBitmap = ForImg
        End If
        ' libgdiplus blends a 24-bit picture over black when its alpha is scaled: draw a 32-bit ARGB copy.
        If fzBitmap.PixelFormat <> PixelFormat.Format32bppArgb Then fzBitmap = New Bitmap(fzBitmap)

        Dim c As Integer

        ' The background is redrawn 1:1 onto a new 32-bit ARGB bitmap of the same size, and that
        ' bitmap receives the overlay.
        Dim newBitmap As Bitmap = New Bitmap(bgBitmap.Width, bgBitmap.Height)

        bgGraphics = Graphics.FromImage(newBitmap)

        img_a = New ImageAttributes()
        Img_Cm = New ColorMatrix()

        bgGraphics.DrawImage(bgBitmap, New Rectangle(0, 0, bgBitmap.Width, bgBitmap.Height), 0, 0, bgBitmap.Width,
                                 bgBitmap.Height, GraphicsUnit.Pixel)

        ' Matrix33 scales only alpha: 0.02 leaves 2% of the overlay showing, and 1 draws it
        ' unchanged.
        Img_Cm.Matrix33 = Opacity

        img_a.SetColorMatrix(Img_Cm, ColorMatrixFlag.Default, ColorAdjustType.Bitmap)

        Dim kI As Integer, jI As Integer
        Dim W As Integer, H As Integer
        Dim Lines As Integer
        ' Tiles of ForW × ForH start at the origin and step by their own size. The loops include
        ' their end values, so 800 × 600 with a 200 × 150 logo draws 5 × 5 = 25 tiles, the last
        ' row and column clipped at the edge. Lines, Round(16.5) = 16, is the count shown in
        ' progress.
        If SpreadMulWater Then
            W = bgBitmap.Width : H = bgBitmap.Height
            Lines = CInt(Math.Round((H / ForH * (W / ForW)) + 0.5, 0))
            ' A tip that contains the same word as the default hint is dropped. Any other tip,
            ' such as PicDeplicate's "generated/total" counter, is appended after a full-width
            ' semicolon.
            If OpacityTip.Contains("透明") Then OpacityTip = "" Else OpacityTip = "；" & OpacityTip

            For j As Integer = 0 To H / ForH '竖着
                kI = 0
                For i As Integer = 0 To W / ForW '横着
                    bgGraphics.DrawImage(fzBitmap, New Rectangle(kI, jI, ForW, ForH), 0, 0, ForW, ForH,
                                         GraphicsUnit.Pixel, img_a)
                    c += 1

                    Console.WriteLine(c & "/" & Lines & OpacityTip)
                    Application.DoEvents()
                    kI += ForW
                Next
                jI += ForH
            Next

        Else
            ' The source rectangle is stretched into the destination rectangle, which is how
            ' PicDeplicate spreads its faint logo over the whole picture.
            bgGraphics.DrawImage(fzBitmap, New Rectangle(BackX, BackY, BackW, BackH), ForX, ForY, ForW, ForH,
                                 GraphicsUnit.Pixel, img_a)
        End If
        If Savepath <> "" Then SaveImageToFile(newBitmap, Savepath, JpegQuality, NoTip, ToGray, False)
        bgGraphics.Dispose()
        ' A BackImg given by the caller is disposed here and replaced by the result through ByRef;
        ' the overlay image is disposed as well.
        bgBitmap.Dispose()
        fzBitmap.Dispose()
        MyImg = newBitmap  '记录处理后的图像
        BackImg = newBitmap '处理后的图像发回原图
        Return newBitmap

    End Function



    ''' <summary>
    ''' Resizes Img to NewWidth × NewHeight, or by the factor KeepZoomRatio when that is not 1,
    ''' without keeping the aspect ratio; optionally fades and saves it. The new bitmap is returned
    ''' and also placed in Img (ByRef) and MyImg. With DisposeImageObj, both images are disposed and
    ''' Nothing is returned.
    ''' </summary>
    Private Function ZoomImg(ByVal PicFile As String, ByVal NewWidth As Integer,
                             ByVal NewHeight As Integer, Optional KeepZoomRatio As Single = 1,
                             Optional Opacity As Single = 255.0F, Optional ByRef Img As Bitmap = Nothing, Optional SavePath As String = "",
                             Optional ByRef NoTip As Boolean = False, Optional JpegQuality As Integer = 80, Optional ToGray As Boolean = False, Optional ByRef Suc As Boolean = False, Optional OverWrite As Boolean = False, Optional DisposeImageObj As Boolean = False) As Bitmap
        On Error Resume Next
        If Img Is Nothing And PicFile <> "" Then Image.FromFile(PicFile)

        ' Any error raised before this point ends the function with Nothing as its result.
        If Err.Number Then
            Exit Function
        Else
            Dim ZoomImage As Image
            ' A factor overrides the explicit size, so an 800-wide image with ratio 0.8 becomes
            ' 640 wide whatever NewWidth says.
            If KeepZoomRatio <> 1 Then
                ZoomImage = New Bitmap(Img, CInt(Img.Width * KeepZoomRatio), CInt(Img.Height * KeepZoomRatio))
            Else
                ZoomImage = New Bitmap(Img, NewWidth, NewHeight)
            End If

            ' Opacity is on the 0–255 scale here. Below 255 the resized copy goes through
            ' SetOpacity, which disposes it and returns a faded copy.
            If Opacity < 255.0F Then ZoomImage = SetOpacity("", ZoomImage, Opacity)

            If SavePath <> "" Then
                SaveImageToFile(ZoomImage, SavePath, JpegQuality, NoTip, ToGray, Suc,
                                        OverWrite, DisposeImageObj)
            End If
            If DisposeImageObj Then
                On Error Resume Next
                Img.Dispose()
                Img = Nothing

                On Error Resume Next
                ZoomImage.Dispose()
                ZoomImage = Nothing
            Else
                Img = ZoomImage

                MyImg = ZoomImage
                Return DirectCast(ZoomImage, Bitmap) '返回放大缩小后的图片
            End If
        End If
    End Function

    ''' <summary>
    ''' Saves Image to SavePath. Extensions containing "jp" (jpg, jpeg, jpe) go through
    ''' CompressImage at JpgQuality; others go through Image.Save, via a temporary copy in the
    ''' program folder when OverWrite is set. Disk-full errors are retried on the user's word. With
    ''' DisposeImageObj, Image (ByRef) and MyImg are disposed and set to Nothing.
    ''' </summary>
    Private Function SaveImageToFile(ByRef Image As System.Drawing.Image, ByVal SavePath As String, Optional JpgQuality As Integer = 80, Optional ByRef NoTip As Boolean = False, Optional ToGray As Boolean = False, Optional ByRef Suc As Boolean = False, Optional OverWrite As Boolean = False, Optional DisposeImageObj As Boolean = True) As Boolean '保存图片
        Suc = False
        If AppPath = "" Then AppPath = GetDirectoryName(Windows.Forms.Application.ExecutablePath)
        ' AppTmp is the same file name inside the program folder. lef, the first character of the
        ' target folder, is passed as the drive letter to ShowDiskFullReport.
        Dim AppTmp As String = AppPath & "\" & GetFileName(SavePath), lef As String = GetDirectoryName(SavePath).Substring(0, 1)
        Dim ext As String = GetExtension(SavePath).ToLower()
        Dim jpgs As Boolean = ext.Contains("jp")
        Do
            If jpgs Then
                On Error Resume Next
                CompressImage("", SavePath, Image, JpgQuality, ToGray, NoTip, Suc, OverWrite)
            Else
                ' OverWrite: the picture is written to AppTmp, the in-memory image released and
                ' the file copied over SavePath. Without DisposeImageObj the image is reloaded
                ' from SavePath, so the caller holds what was written.
                If OverWrite Then
                    On Error Resume Next
                    Image.Save(AppTmp)
                    Image.Dispose()
                    Image = Nothing
                    FileCopy(AppTmp, SavePath)
                    If Dir(AppTmp) <> Dir(SavePath) Then Kill(AppTmp)
                    If Err.Number = 0 And ToGray = True Then
                        On Error Resume Next
                        BmpToJpg(SavePath, SavePath, JpgQuality, ToGray)
                    End If
                    If Not DisposeImageObj Then Image = New Bitmap(SavePath)
                Else
                    On Error Resume Next
                    Image.Save(SavePath)
                    ' After a successful plain save, ToGray hands the file to BmpToJpg; GIF
                    ' targets are left out of that step.
                    If Err.Number = 0 And ToGray = True And Not ext.Contains("gif") Then
                        On Error Resume Next
                        BmpToJpg(SavePath, SavePath, JpgQuality, ToGray)
                    End If
                End If
            End If
            ' Only error 61 with NoTip False leads to the dialog and a possible retry.
            If Err.Number = 61 And Not NoTip Then
                If ShowDiskFullReport(lef, NoTip) Then Exit Do
            End If
        Loop While Err.Number = 61 And Not NoTip

        Suc = Err.Number = 0 Or Not (Err.Number = 61)
        If DisposeImageObj Then
            On Error Resume Next
            MyImg.Dispose()
            MyImg = Nothing

            On Error Resume Next
            Image.Dispose()
            Image = Nothing
        End If
        Return Suc
    End Function

    ''' <summary>
    ''' Writes FromImage (or the file InputPic) as a JPEG at the given quality, through a temporary
    ''' copy in the program folder when OverWrite is set. Returns True and sets Suc when the save
    ''' succeeds; any exception returns False.
    ''' </summary>
    Private Function CompressImage(ByVal InputPic As String, ByVal SavePath As String, Optional ByRef FromImage As Image = Nothing, Optional ByVal Quality As Integer = 80, Optional ByVal ToGray As Boolean = False, Optional ByRef NoTip As Boolean = False, Optional ByRef Suc As Boolean = False, Optional OverWrite As Boolean = False) As Boolean
        '按指定品质(0-100，最差-最好)将图片保存为JPEG
        If AppPath = "" Then AppPath = GetDirectoryName(Windows.Forms.Application.ExecutablePath)
        Dim AppTmp As String = AppPath & "\" & GetFileName(SavePath)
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

            ' The encoder list is scanned for the JPEG codec; if several match, the last one found
            ' is used.
            For Each jpgEncoder As System.Drawing.Imaging.ImageCodecInfo In jgpEncoder
                If jpgEncoder.MimeType = "image/jpeg" Then
                    jpgEncoderInfo = jpgEncoder
                End If

            Next
            Params.Param(0) = New System.Drawing.Imaging.EncoderParameter(Imaging.Encoder.Quality, CLng(Quality))
            ' With OverWrite the JPEG goes to AppTmp, the image is released and, after the copy,
            ' reloaded from SavePath, so FromImage ends up holding the saved result.
            If OverWrite Then
                FromImage.Save(AppTmp, jpgEncoderInfo, Params)
                FromImage.Dispose()
                FromImage = Nothing
                FileCopy(AppTmp, SavePath)
                FromImage = Bitmap.FromFile(SavePath)
                If Dir(AppTmp) <> Dir(SavePath) Then Kill(AppTmp)
            Else
                FromImage.Save(SavePath, jpgEncoderInfo, Params)
            End If
            ' ToGray hands the finished JPEG to BmpToJpg after the save.
            If ToGray = True Then BmpToJpg(SavePath, SavePath, Quality, True)
            Suc = True
            Return True
        Catch
            Return False
        End Try
    End Function '压缩图片

    ''' <summary>
    ''' Draws Text on BackImg, or on a copy of the picture at PicFile, at x, y. Options are a
    ''' background box, a border, rotation and an outline-only style. It returns the image, or with
    ''' SavePath saves and disposes it. BackImg is drawn on in place.
    ''' </summary>
    Private Function PrintText(ByVal PicFile As String, ByVal Text As String, ByVal x As Integer, ByVal y As Integer,
                               ByVal FontName As String, ByVal FontSize As Integer,
                               ByVal Red As Integer, ByVal Green As Integer, ByVal Blue As Integer,
                               ByVal Alpha As Integer, ByVal IsCutOut As Boolean, ByVal FontBold As Boolean,
                               ByVal FontItalic As Boolean, ByVal FontUnderline As Boolean,
                               ByVal FontStrikethru As Boolean, ByVal FontBorderWidth As Integer, ByVal BoardRed As Integer,
                               ByVal BoardGreen As Integer, ByVal BoardBlue As Integer, ByVal BoardAlpha As Integer,
                               ByVal AddBackColor As Boolean, ByVal BackColorAlpha As Integer, ByVal BRed As Integer,
                               ByVal BGreen As Integer, ByVal BBlue As Integer, ByVal RotateAngle As Single, Optional ByRef BackImg As Bitmap = Nothing,
                               Optional ByRef NoTip As Boolean = True, Optional ByVal SavePath As String = "", Optional ByVal ZimuCenter As Boolean = False, Optional ByVal IsKLOkText As Boolean = False, Optional ByVal SpreadMulWater As Boolean = False, Optional ByVal AlphaValue As String = "0-255", Optional ByVal AngleTip As String = "正值顺时针，负值逆时针", Optional ByVal JpegQuality As Integer = 80, Optional ByVal ToGray As Boolean = False) As Bitmap '打印文字
        Dim C As Color = Color.FromArgb(Alpha, Red, Green, Blue)
        ' IsKLOkText switches to fully opaque white text with a 1-pixel blue outline and
        ' suppresses the background box and the border.
        If IsKLOkText Then
            Alpha = 255
            BoardAlpha = 255
            BackColorAlpha = 255
            C = Color.White
            Red = 255
            Green = 255
            Blue = 255
        End If
        Dim w As Integer, h As Integer, Flags As FontStyle
        Dim B As Color = Color.FromArgb(BoardAlpha, BoardRed, BoardGreen, BoardBlue),
            Bg As Color = Color.FromArgb(BackColorAlpha, BRed, BGreen, BBlue)
        ' Outline-only text is drawn 1.383 times larger: size 40 becomes 55.
        If IsCutOut Then FontSize = CInt(FontSize * 1.383)
        Dim ImgZone As Bitmap
        ' Without BackImg, the file's image is cloned and disposed at once, so the file is not
        ' held open by Image.FromFile.
        If BackImg IsNot Nothing Then
            ImgZone = BackImg
        Else
            Dim FImage As Image = System.Drawing.Image.FromFile(PicFile)
            ImgZone = CType(FImage.Clone(), Bitmap)
            FImage.Dispose()
            FImage = Nothing
        End If

        w = ImgZone.Width
        h = ImgZone.Height
        Dim OriW As Integer = w

        Dim ratio As Single = CSng(w / h)
        Dim g As Graphics = Graphics.FromImage(ImgZone)
        g.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.GammaCorrected

        If FontBold Then Flags = Flags Or FontStyle.Bold
        If FontItalic Then Flags = Flags Or FontStyle.Italic
        If FontUnderline Then Flags = Flags Or FontStyle.Underline
        If FontStrikethru Then Flags = Flags Or FontStyle.Strikeout
        Dim font = New System.Drawing.Font(FontName, FontSize, Flags)
        Dim oBrush As Brush = New SolidBrush(C)
        g.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.GammaCorrected

        Dim TextSize As SizeF = g.MeasureString(Text, font)
        Dim w3 As Integer, h3 As Integer
        Dim ReSizeRadio As Boolean
        If w3 > w Then
            ReSizeRadio = True
            w = w3
            h = CInt(w3 / ratio)
            ratio = CSng(OriW / w)
            ImgZone = ZoomImg("", w, h, Img:=ImgZone)
        End If

        w3 = CInt(TextSize.Width)
        ' The box used for the background and border is the measured text width by 90% of its
        ' height; outline-only text shrinks it to 75% × 80%.
        h3 = CInt(TextSize.Height * 0.9)
        If IsCutOut Then
            w3 = CInt(w3 * 0.75) : h3 = CInt(h3 * 0.8)
        End If

        ' The box is cut at the picture's right and bottom edges: in an 800-wide picture, text 200
        ' wide at x 700 gets a box 100 wide.
        If ImgZone.Width - x < w3 Then w3 = ImgZone.Width - x
        If ImgZone.Height - y < h3 Then h3 = ImgZone.Height - y

        ' ZimuCenter centres the box horizontally and moves x with it, so the text follows.
        If ZimuCenter Then x = CInt((ImgZone.Width - w3) / 2)
        If AddBackColor And Not IsKLOkText Then  '如果绘制文本背景板,在嵌字标签下不绘制
            Dim oBrush2 As Brush = New SolidBrush(Bg)

            ' Rotation turns about the box's top-left corner x, y. Positive angles turn clockwise
            ' on the y-down canvas, and the transform is reset so later drawing is unrotated.
            If RotateAngle <> 0 Then '有旋转按照旋转绘制
                g.TranslateTransform(x, y)
                g.RotateTransform(RotateAngle)
                g.FillRectangle(oBrush2, New Rectangle(0, 0, w3, h3))
                g.ResetTransform() '变换完毕后再还原
            Else
                g.FillRectangle(oBrush2, New Rectangle(x, y, w3, h3))
            End If
        End If

        If FontBorderWidth > 0 And Not IsKLOkText Then  '文字边框
            Dim oPen As Pen = New Pen(B)
            oPen.Width = FontBorderWidth
            ' The border rectangle reaches FontBorderWidth past the box on every side.
            Dim ZoneBorader As Rectangle = New Rectangle(x - FontBorderWidth, y - FontBorderWidth, w3 + (2 * FontBorderWidth), h3 + (2 * FontBorderWidth))
            If RotateAngle <> 0 Then '有旋转按照旋转绘制
                g.TranslateTransform(x - FontBorderWidth, y - FontBorderWidth)
                g.RotateTransform(RotateAngle)
                g.DrawRectangle(oPen, New Rectangle(0, 0, w3 + (2 * FontBorderWidth), h3 + (2 * FontBorderWidth)))
                g.ResetTransform() '变换完毕后再还原
            Else
                g.DrawRectangle(oPen, ZoneBorader)
            End If
        End If

        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        ' Outline styles build a GraphicsPath from the glyphs and stroke it. For IsKLOkText, x
        ' first moves left by 20% of the box height and the glyphs are filled white before the
        ' blue outline.
        If IsCutOut Or IsKLOkText Then
            If IsKLOkText Then x = CInt(x - h3 * 0.2)

            Dim Pth As New Drawing2D.GraphicsPath()
            Dim fontfam As New System.Drawing.FontFamily(FontName)
            Pth.AddString(Text, fontfam, CInt(Flags), FontSize, New Point(x, y), StringFormat.GenericDefault)
            If IsKLOkText Then oBrush = New SolidBrush(Color.White) : g.FillPath(oBrush, Pth)

            Dim opn As Pen
            If IsKLOkText Then
                opn = New Pen(Color.Blue)
            Else
                opn = New Pen(C)
            End If
            If IsKLOkText Then
                opn.Width = 1
            End If

            If RotateAngle <> 0 Then '有旋转按照旋转绘制
                g.TranslateTransform(x, y)
                g.RotateTransform(RotateAngle)
                g.DrawPath(opn, Pth)
                g.ResetTransform() '变换完毕后再还原
            Else
                g.DrawPath(opn, Pth)
            End If
        Else
            ' Plain text is filled with the brush; under rotation it is drawn at 0,0 of the
            ' translated space, which is the point x, y.
            If RotateAngle <> 0 Then '有旋转按照旋转绘制
                g.TranslateTransform(x, y)
                g.RotateTransform(RotateAngle)
                g.DrawString(Text, font, oBrush, 0, 0)
                g.ResetTransform() '变换完毕后再还原
            Else
                g.DrawString(Text, font, oBrush, x, y)
            End If
        End If

        If ReSizeRadio Then ImgZone = ZoomImg("", 0, 0, ratio, Img:=ImgZone)
        On Error Resume Next
        g.Dispose()
        g = Nothing
        ' With SavePath the image is saved and disposed, and the result is Nothing.
        If SavePath <> "" Then
            SaveImageToFile(ImgZone, SavePath, JpegQuality, NoTip,
                                        ToGray:=ToGray)
            ImgZone.Dispose()
            ImgZone = Nothing
        Else
            Return ImgZone
        End If
    End Function
End Class
