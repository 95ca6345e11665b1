' Joins two or three images into one strip, cuts an image into listed zones or a grid of numbered
' slice files, converts a file through Aspose.Imaging, fits an image onto a background canvas, and
' stamps a logo or text onto GIF frames before re-encoding them. The methods chain the class's
' ZoomImg, OverlayImgs, DrawPicZone, SaveImageToFile and text helpers, which take and return an
' Image. Each result is reassigned to the working variable before the next step. Long loops write
' "done/total" strings to the shared ProgInfos field and call Application.DoEvents so the UI
' thread keeps responding. Optional ByRef Image parameters let a caller pass an image already in
' memory instead of a path, and several methods dispose those images and set the caller's variable
' to Nothing.
Option Explicit On
Imports Gif.Components
Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO

Partial Public Class EvsaRexToolKits

    ''' <summary>
    ''' Returns one image holding the inputs side by side or stacked. HorizoneAps True lays them
    ''' left to right, centred vertically. False stacks them top to bottom, centred horizontally.
    ''' Any Image argument left Nothing is loaded from its path, and ImgFile3 "" with Img3 Nothing
    ''' gives a two-image result.
    ''' </summary>
    Function ImagesPaireCouple(CanvasFile As String, ImgFile1 As String, ImgFile2 As String, Optional ImgFile3 As String = "", Optional ByRef CanvasImg As Image = Nothing, Optional ByRef Img1 As Image = Nothing, Optional ByRef Img2 As Image = Nothing, Optional ByRef Img3 As Image = Nothing, Optional SaveFile As String = "", Optional JpgQuality As Integer = 80, Optional HorizoneAps As Boolean = False, Optional ResizeToW As Integer = 0, Optional ResizeToH As Integer = 0, Optional ByRef NoTip As Boolean = False) As Image
        If CanvasImg Is Nothing Then CanvasImg = Drawing.Image.FromFile(CanvasFile)
        If Img1 Is Nothing Then Img1 = Drawing.Image.FromFile(ImgFile1)
        If Img2 Is Nothing Then Img2 = Drawing.Image.FromFile(ImgFile2)
        If Img3 Is Nothing And ImgFile3 <> "" Then Img3 = Drawing.Image.FromFile(ImgFile3)
        ' In the horizontal branch TotalAllAps_Width is the summed width and TotA_H_W the tallest
        ' height. In the vertical branch the roles flip: heights are summed and the widest width
        ' is kept. Example: horizontal 200x100 and 300x150 give 500 and 150.
        Dim TotalAllAps_Width, TotA_H_W, TAAPSw_left, TAAPSw_top As Integer
        If HorizoneAps Then
            TotalAllAps_Width += Img1.Width
            If TotA_H_W < Img1.Height Then
                TotA_H_W = Img1.Height
            End If
            TotalAllAps_Width += Img2.Width
            If TotA_H_W < Img2.Height Then
                TotA_H_W = Img2.Height
            End If
            If Img3 IsNot Nothing Then
                TotalAllAps_Width += Img3.Width
                If TotA_H_W < Img3.Height Then
                    TotA_H_W = Img3.Height
                End If
            End If

            ' The canvas is passed to ZoomImg at the strip size, so the canvas file's own
            ' dimensions do not set the result size.
            CanvasImg = ZoomImg("", TotalAllAps_Width, TotA_H_W, 1, 255, CanvasImg)
            ' Centring offset: with strip height 150 and image height 100, top is 25. "/" yields a
            ' Double and the Integer assignment rounds half to even, so 49.5 becomes 50 and 48.5
            ' becomes 48.
            TAAPSw_top = (TotA_H_W - Img1.Height) / 2
            TAAPSw_left = 0
            CanvasImg = OverlayImgs("", TAAPSw_left, TAAPSw_top, Img1.Width, Img1.Height, "", CanvasImg, Img1)
            ' Each following image starts at the right edge of the one before it.
            TAAPSw_left += Img1.Width
            TAAPSw_top = (TotA_H_W - Img2.Height) / 2
            CanvasImg = OverlayImgs("", TAAPSw_left, TAAPSw_top, Img2.Width, Img2.Height, "", CanvasImg, Img2)
            If Img3 IsNot Nothing Then
                TAAPSw_left += Img2.Width
                TAAPSw_top = (TotA_H_W - Img3.Height) / 2
                CanvasImg = OverlayImgs("", TAAPSw_left, TAAPSw_top, Img3.Width, Img3.Height, "", CanvasImg, Img3)
            End If
        Else
            TotalAllAps_Width += Img1.Height
            If TotA_H_W < Img1.Width Then
                TotA_H_W = Img1.Width
            End If
            TotalAllAps_Width += Img2.Height
            If TotA_H_W < Img2.Width Then
                TotA_H_W = Img2.Width
            End If
            If Img3 IsNot Nothing Then
                TotalAllAps_Width += Img3.Height
                If TotA_H_W < Img3.Width Then
                    TotA_H_W = Img3.Width
                End If
            End If

            ' Width and height arguments are in the opposite order from the horizontal branch
            ' because the two totals have swapped roles.
            CanvasImg = ZoomImg("", TotA_H_W, TotalAllAps_Width, 1, 255, CanvasImg)
            TAAPSw_left = (TotA_H_W - Img1.Width) / 2
            TAAPSw_top = 0
            CanvasImg = OverlayImgs("", TAAPSw_left, TAAPSw_top, Img1.Width, Img1.Height, "", CanvasImg, Img1)
            ' Img2 starts directly under Img1, and Img3 then moves down by Img2's height.
            TAAPSw_top = Img1.Height
            TAAPSw_left = (TotA_H_W - Img2.Width) / 2
            CanvasImg = OverlayImgs("", TAAPSw_left, TAAPSw_top, Img2.Width, Img2.Height, "", CanvasImg, Img2)
            If Img3 IsNot Nothing Then
                TAAPSw_top += Img2.Height
                TAAPSw_left = (TotA_H_W - Img3.Width) / 2
                CanvasImg = OverlayImgs("", TAAPSw_left, TAAPSw_top, Img3.Width, Img3.Height, "", CanvasImg, Img3)
            End If

        End If
        ' The final resize runs only for a non-zero ResizeToH, and ResizeToW is passed as given.
        If ResizeToH <> 0 Then
            CanvasImg = ZoomImg("", ResizeToW, ResizeToH, 1, 255, CanvasImg)
        End If
        If SaveFile <> "" Then
            SaveImageToFile(CanvasImg, SaveFile, JpgQuality, NoTip)
        End If
        ' The inputs are disposed and, being ByRef, the caller's variables are cleared. The
        ' returned canvas stays alive and is the caller's to dispose.
        Img1.Dispose() : Img1 = Nothing
        Img2.Dispose() : Img2 = Nothing
        ' Img3 is Nothing in the two-image case, and resuming on error lets the Dispose call on it
        ' be passed over.
        On Error Resume Next
        Img3.Dispose() : Img3 = Nothing
        Return CanvasImg
    End Function

    ''' <summary>
    ''' Cuts several rectangles from one image and saves each as its own file, returning the number
    ''' of entries processed. MulDrawZoneParams holds entries separated by carriage returns, each
    ''' "x,y,w,h" in the order DrawPicZone takes position and size.
    ''' </summary>
    Function MulDrawPicZone(InputImageFile As String, ByVal Savepath As String, ByVal SaveName As String, ByVal SaveExt As String, MulDrawZoneParams As String, Optional ByRef InputImage As Image = Nothing, Optional PercentCut As Boolean = True, Optional JpegQuality As Integer = 80, Optional ByRef NoTip As Boolean = False, Optional ToGray As Boolean = False) As Integer
        If InputImage Is Nothing Then InputImage = Drawing.Image.FromFile(InputImageFile)
        Dim PointArray() As String = MulDrawZoneParams.Split(vbCr)
        ' The loop stops one short of the last split element, so text after the final carriage
        ' return is never cut. For example, "a" & vbCr & "b" & vbCr splits into three elements,
        ' giving pointcount 2 and two cuts.
        Dim pointcount As Integer = PointArray.GetUpperBound(0)
        Dim SaveImg As Image
        ' Files go to Savepath/SaveName/SaveName_1.ext, numbered from 1 in list order.
        Directory.CreateDirectory(Savepath & "/" & SaveName)
        Savepath = Savepath & "/" & SaveName & "/" & SaveName
        Dim imgi As Integer
        Dim picw As Integer = InputImage.Width
        Dim pich As Integer = InputImage.Height
        For i As Integer = 0 To pointcount - 1
            imgi += 1
            Dim Points() As String = PointArray(i).Split(",")
            ' With PercentCut, entries are percentages of the image. On an 800x600 image,
            ' "10,20,50,25" becomes x 80, y 120, w 400, h 150, and Int drops any fraction.
            If PercentCut Then
                Points(0) = Int(picw * Points(0) / 100)
                Points(1) = Int(pich * Points(1) / 100)
                Points(2) = Int(picw * Points(2) / 100)
                Points(3) = Int(pich * Points(3) / 100)
            End If
            ' Each cut works on a clone of the source, so the source is never handed to
            ' DrawPicZone. The returned image is disposed at once, because the output goes to the
            ' path passed along.
            SaveImg = DrawPicZone("", Points(0), Points(1), Points(2), Points(3), JpegQuality, InputImage.Clone, 0, 0, Savepath & "_" & imgi & "." & SaveExt, NoTip, 255, False, False, False, False, 0)
            ProgInfos = imgi & "/" & pointcount
            SaveImg.Dispose() : SaveImg = Nothing
            Application.DoEvents()
        Next
        ' The source is disposed only after every cut, which also clears the caller's ByRef
        ' reference.
        InputImage.Dispose() : InputImage = Nothing
        Return pointcount
    End Function

    'OrderFromRihgtToLeft:顺序从右往左，向下行递增
    '非等分图片，NonSplitRowsParams：如:"100,120,150,200"表示纵向4行，四行裁切分析的图像高度分别为100，120，150，200像素，高度之和必须等于图片原始高度，否则出现空边
    'NonSplitColsParams：'非等分图片，:如"90，200,120,132"表示横向4列，列裁切分析的图像宽度分别为90，200,120,132像素,宽度之和必须等于图片原始宽度，否则出现空边
    'MeanSplitRows:等分图片：纵向3行，即整个图片切均分成三行小图，该参数代表图片纵向均分为几行
    'MeanSplitCols：等分图片：横向3列，即整个图片切均分成三列小图，该参数代表图片横向均分为几列
    Function SplitImageToSlices(InputImageFile As String, ByVal Savepath As String, ByVal SaveName As String, ByVal SaveExt As String, ByVal MeanSplitRows As Integer, ByVal MeanSplitCols As Integer, Optional ByRef InputImage As Image = Nothing, Optional NonSplitRowsParams As String = "", Optional NonSplitColsParams As String = "", Optional JpegQuality As Integer = 80, Optional OrderFromRihgtToLeft As Boolean = False,
                                Optional ByVal ShowErr As Boolean = False) As Integer
        ' Cuts the image into a grid and saves each cell as a numbered file. Uneven mode applies
        ' only when both NonSplitRowsParams and NonSplitColsParams are non-empty; otherwise
        ' MeanSplitRows and MeanSplitCols give equal cells.
        If InputImage Is Nothing Then InputImage = Drawing.Image.FromFile(InputImageFile)
        Dim NonSplit As Boolean = (NonSplitColsParams <> "") And (NonSplitRowsParams <> "")
        Dim NonSplitRowsArray() As String = Split(NonSplitRowsParams, ",")
        Dim NonSplitColsArray() As String = Split(NonSplitColsParams, ",")
        If NonSplit Then
            NonSplitRowsArray = Split(NonSplitRowsParams, ",")
            NonSplitColsArray = Split(NonSplitColsParams, ",")
            ' Counts become element counts, so "100,120,150,200" sets MeanSplitRows to 4.
            MeanSplitCols = NonSplitColsArray.GetUpperBound(0) + 1
            MeanSplitRows = NonSplitRowsArray.GetUpperBound(0) + 1
        End If
        Directory.CreateDirectory(Savepath & "/" & SaveName)
        Savepath = Savepath & "/" & SaveName & "/" & SaveName
        Dim CutX, CutY As Integer
        ' Equal cell size is the image size divided by the count and rounded. For 1000 px over 3
        ' columns each slice is 333 wide, and the three slices cover x 0 to 998. A count of 0
        ' makes the quotient infinite, and the conversion to Integer throws.
        Dim SplitSliceW As Integer = InputImage.Width / MeanSplitCols
        Dim SplitSliceH As Integer = InputImage.Height / MeanSplitRows
        Dim SaveImg As Image
        ' Returns and reports rows*cols, the number of slices cut.
        Dim AllSlicesNum As Integer = MeanSplitRows * MeanSplitCols
        Dim SequenceIndex As Integer
        Dim RowStartNum As Integer
        If Not NonSplit Then
            For RowIndex As Integer = 0 To MeanSplitRows - 1
                ' Right to left: each row counts down from its last number, rows numbered downwards.
                If OrderFromRihgtToLeft Then SequenceIndex = (RowIndex + 1) * MeanSplitCols
                ' Example with 2 rows of 3: left to right numbers the cells 1,2,3 then 4,5,6,
                ' while right to left numbers them 3,2,1 then 6,5,4. In that mode slice 1 is the
                ' top-right cell.
                For ColIndex As Integer = 0 To MeanSplitCols - 1
                    If Not OrderFromRihgtToLeft Then
                        SequenceIndex += 1
                    End If
                    SaveImg = DrawPicZone("", CutX, CutY, SplitSliceW, SplitSliceH, JpegQuality, InputImage.Clone, 0, 0, Savepath & "_" & SequenceIndex & "." & SaveExt, ShowErr, 255, False, False, False, False, 0)
                    If OrderFromRihgtToLeft Then
                        SequenceIndex -= 1
                    End If
                    ' RowStartNum counts slices cut so far across all rows and feeds only the
                    ' progress text.
                    RowStartNum += 1
                    ProgInfos = RowStartNum & "/" & AllSlicesNum
                    CutX += SplitSliceW
                    SaveImg.Dispose() : SaveImg = Nothing
                    Application.DoEvents()
                Next
                ' At each row end the column offset returns to 0 and the row offset moves down one
                ' cell height.
                CutX = 0
                CutY += SplitSliceH
            Next
        Else
            For RowIndex As Integer = 0 To MeanSplitRows - 1
                ' Right to left: each row counts down from its last number, rows numbered downwards.
                If OrderFromRihgtToLeft Then SequenceIndex = (RowIndex + 1) * MeanSplitCols
                For ColIndex As Integer = 0 To MeanSplitCols - 1
                    If Not OrderFromRihgtToLeft Then
                        SequenceIndex += 1
                    End If
                    ' Each slice takes its listed width and height.
                    SaveImg = DrawPicZone("", CutX, CutY, NonSplitColsArray(ColIndex), NonSplitRowsArray(RowIndex), JpegQuality, InputImage.Clone, 0, 0, Savepath & "_" & SequenceIndex & "." & SaveExt, ShowErr, 255, False, False, False, False, 0)
                    If OrderFromRihgtToLeft Then
                        SequenceIndex -= 1
                    End If
                    RowStartNum += 1
                    ProgInfos = RowStartNum & "/" & AllSlicesNum
                    ' Offsets accumulate the listed sizes, so widths "90,200" put the second
                    ' column at x 90. List entries convert implicitly from text to numbers here
                    ' and in the cut call.
                    CutX += NonSplitColsArray(ColIndex)
                    SaveImg.Dispose() : SaveImg = Nothing
                    Application.DoEvents()
                Next
                CutX = 0
                CutY += NonSplitRowsArray(RowIndex)
            Next
        End If
        ' The source is disposed after the last slice, and the caller's ByRef variable is cleared.
        InputImage.Dispose() : InputImage = Nothing
        Return AllSlicesNum
    End Function

    ''' <summary>
    ''' Applies the Aspose.Imaging license file, loads ApgFile, saves it to OutImgFile and can then
    ''' re-encode it through BmpToJpg. The return value is True when Err holds no error at the end.
    ''' </summary>
    Function ConvertApgToImg(ApgFile As String, OutImgFile As String, LicenseFile As String, Optional ByRef NoTip As Boolean = False, Optional ToGray As Boolean = False, Optional Quality As Integer = 80) As Boolean
        Dim Psd2apg As New Aspose.Imaging.License
        Psd2apg.SetLicense(LicenseFile)
        On Error Resume Next
        Dim Apgimg As Aspose.Imaging.Image = Aspose.Imaging.Image.Load(ApgFile)
        ' Error 61 is the Visual Basic "Disk full" error. While it occurs and NoTip is False the
        ' save is retried. ShowDiskFullReport gets the output path's first character as the drive
        ' letter, and a True result from it ends the retries.
        Do
            On Error Resume Next
            Apgimg.Save(OutImgFile)
            If Err.Number = 61 And NoTip = False Then
                If ShowDiskFullReport(OutImgFile.Substring(0, 1), NoTip) Then Exit Do
            End If
            ' Re-encoding runs only when gray output or a quality other than 80 is requested, and
            ' it overwrites the saved file in place.
            If ToGray Or Quality <> 80 Then
                On Error Resume Next
                BmpToJpg(OutImgFile, OutImgFile, Quality, ToGray)
            End If
        Loop While Err.Number = 61 And NoTip = False
        Return Err.Number = 0
    End Function

    ''' <summary>
    ''' Shrinks an image to fit inside NewW by NewH without changing its aspect ratio. The image is
    ''' then centred on a background loaded from BackCanvas and the result is saved. The function
    ''' sets no return value.
    ''' </summary>
    Function KeepAspectZoomAndOverlay(SrcFile As String, BackCanvas As String, NewW As Integer, NewH As Integer, SaveToFile As String, Optional JpegQuality As Integer = 80, Optional Togray As Boolean = False, Optional ByRef NoTip As Boolean = False)
        Dim Srcimg As Image = Drawing.Image.FromFile(SrcFile)
        Dim CompressW As Integer
        Dim CompressH As Integer
        Dim myThumbSize As Single
        CompressW = Srcimg.Width
        CompressH = Srcimg.Height
        ' Example: 1200x800 into 600x600 has ratio 1.5, and capping width at 600 gives height 400,
        ' which already fits. For 400x1000, the width check passes and the height cap gives 600
        ' with width 240. An image already inside the box keeps its size.
        myThumbSize = CompressW / CompressH
        If CompressW > NewW Then
            CompressW = NewW
            CompressH = CompressW / myThumbSize
        End If
        If CompressH > NewH Then
            CompressH = NewH
            CompressW = CompressH * myThumbSize
        End If
        Srcimg = ZoomImg("", CompressW, CompressH, 1, 255, Srcimg, "", False, 80, False, False, False, False)
        Dim Canvas As Image
        Canvas = Drawing.Image.FromFile(BackCanvas)
        ' Offsets centre the image in NewW by NewH, not in the canvas file's own size. The 240x600
        ' case starts at (180,0).
        Dim LtX As Int32 = (NewW - CompressW) / 2
        Dim LtY As Int32 = (NewH - CompressH) / 2
        ' The overlay result replaces Srcimg, so that variable now holds the composed image that
        ' gets saved and disposed.
        Srcimg = OverlayImgs("", LtX, LtY, CompressW, CompressH, "", Canvas, Srcimg, 80, "", False, 1, False, False, False, False, False, "0-1")
        SaveImageToFile(Srcimg, SaveToFile, JpegQuality, NoTip, Togray, False, False, False)
        Srcimg.Dispose() : Canvas.Dispose()
        Srcimg = Nothing : Canvas = Nothing
    End Function


    ''' <summary>
    ''' Reads every frame of a GIF, draws a logo and/or text onto frames, and writes a new animated
    ''' GIF through AnimatedGifEncoder with one shared delay and repeat setting. No value is
    ''' returned.
    ''' </summary>
    Function AddLogoTextToGiff(ByVal InGifFile As String, ByVal OutGiffFile As String, Optional ByVal Repeat As Integer = 0, Optional ByVal Delay As Integer = 500, Optional ByRef InTifImage As Image = Nothing, Optional LogoFile As String = "", Optional LogoImg As Image = Nothing, Optional TextForPrint As String = "", Optional Opacity As Single = 1, Optional Logox As Integer = 0, Optional Logoy As Integer = 0, Optional LogoW As Integer = 0, Optional LogoH As Integer = 0, Optional Textx As Integer = 0, Optional Texty As Integer = 0, Optional FontName As String = "微软雅黑", Optional Fontize As Integer = 40, Optional Red As Integer = 255, Optional Green As Integer = 255, Optional Blue As Integer = 255, Optional FontBold As Boolean = True, Optional IsCutOut As Boolean = False, Optional RotAngle As Single = 0, Optional IsVLD As Boolean = False, Optional ByVal ShowErr As Boolean = False) As Image
        Dim gifImgs As New Bitmap(InGifFile)
        ' Frames are read along the file's first frame dimension, which for GIF files is the time
        ' dimension.
        Dim dimension As New System.Drawing.Imaging.FrameDimension(gifImgs.FrameDimensionsList(0))
        Dim frameNum As Int32 = gifImgs.GetFrameCount(dimension)
        Dim img(0 To frameNum - 1)
        Dim i As Integer
        ' A LogoFile replaces any LogoImg passed in, and a positive LogoW resizes the logo to
        ' LogoW by LogoH.
        If LogoFile <> "" Then
            LogoImg = Drawing.Image.FromFile(LogoFile)
        End If
        If LogoImg IsNot Nothing And LogoW > 0 Then
            LogoImg = ZoomImg("", LogoW, LogoH, 1, 255, LogoImg)
        End If
        Dim PicX, PicY As Integer
        Dim Totalframe As Integer = img.Count
        For i = 0 To Totalframe - 1
            gifImgs.SelectActiveFrame(dimension, i)
            ' Each frame is copied into its own Bitmap so the frames remain usable after the
            ' source bitmap is disposed before encoding.
            img(i) = New Bitmap(gifImgs)
            ' Without IsVLD only frames 0 to 10, the first eleven, are marked, and later frames
            ' are copied unchanged.
            If IsVLD = True Or (IsVLD = False And i <= 10) Then
                If LogoImg IsNot Nothing Then
                    img(i) = OverlayImgs("", Logox, Logoy, LogoImg.Width, LogoImg.Height, "", img(i), LogoImg, , , , Opacity)
                End If
                If TextForPrint <> "" Then
                    ' Rotated or cut-out text goes through PrintText, and plain text through
                    ' PrintOpacityText. In both, Opacity * 255 is passed as the alpha, so an
                    ' Opacity of 1 maps to 255.
                    If RotAngle <> 0 Or IsCutOut Then
                        img(i) = PrintText("", TextForPrint, Textx, Texty, FontName, Fontize, Red, Green, Blue, Opacity * 255, IsCutOut, FontBold, False, False, False, 0, 255, 255, 255, Opacity * 255, False, Opacity * 255, 255, 255, 255, RotAngle, img(i), True, "", False, False, False, "0-255", "正值顺时针，负值逆时针", 80, False)
                    Else
                        img(i) = PrintOpacityText("", TextForPrint, Textx, Texty, FontName, Fontize, Red, Green, Blue, FontBold, False, False, False, PicX, PicY, Opacity * 255, "", img(i), True, "0-255", 80, False)
                    End If
                End If
            End If
            ProgInfos = i & "/" & Totalframe
            Application.DoEvents()
        Next

        gifImgs.Dispose() : gifImgs = Nothing

        ' Start opens OutGiffFile before the delay, repeat and frames are set, and Finish
        ' completes the file.
        Dim en = New AnimatedGifEncoder()
        en.Start(OutGiffFile)
        en.SetDelay(Delay)
        '-1:no repeat,0:always repeat
        en.SetRepeat(Repeat)
        For i = 0 To Totalframe - 1
            ' A frame that fails to encode is passed over and encoding continues with the next
            ' one.
            On Error Resume Next
            en.AddFrame(img(i))
            ProgInfos = i & "/" & Totalframe
            Application.DoEvents()
        Next
        On Error Resume Next
        en.Finish()
        en = Nothing
    End Function

End Class
