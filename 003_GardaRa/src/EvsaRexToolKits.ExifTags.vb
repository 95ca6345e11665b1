Imports System.Drawing
Imports System.IO
Imports System.Text
Imports System.Text.Encoding

Partial Public Class EvsaRexToolKits


    Public Function GetSetColor(ByRef R As Byte, ByRef G As Byte, ByRef B As Byte) As String
        Dim myColorDialog As System.Windows.Forms.ColorDialog = New System.Windows.Forms.ColorDialog()
        ' On Cancel, R, G and B keep their values and the function returns Nothing.
        If myColorDialog.ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then Exit Function
        R = myColorDialog.Color.R
        G = myColorDialog.Color.G
        B = myColorDialog.Color.B
        ' Color.Name gives a known color's name, otherwise its ARGB value as eight hex digits.
        Return myColorDialog.Color.Name
    End Function



    'To extract images of PDF, or Doc & Docs uris including Pages, or Bitmaps, or Slides, or sheets of EXcel, even Meta Files
    ''' <summary>
    ''' Threaded function for extract images from a media format document file,
    ''' including of doc/docs or xls/xlss or ppt/ppts files, or the multi-frame image files,
    ''' for the multi-frame image file, to save converted images to file path, it can and just only can append XResolution with YResolution format parameter like this "dpiOfX,dpiOfY",
    ''' to directly convert the result, in to the different formats of image file.
    ''' only in the single page mode, which frame index set by startpage is greater than zero, eg. startpage param not equal to zero must be set,
    ''' to support svg, emf, vsd, .djvu, cmx, wmf, dxf etc vector image format reading & writing & manipulation,
    ''' and support png, jpg, gif, tiff, bmp, psd, webp, jfif, jpeg2000, 3fr, rw2, cr2, crw, arw, eps etc. bitmap image format manipulation, reading & writing.
    ''' </summary>
    ''' <param name="InFile">a full path of the file origin to be extracted images</param>
    ''' <param name="SavePath">a path of directory, to save output images</param>
    ''' <param name="Ext">the Image extension of output images</param>
    ''' <param name="AposeLincensFile">a lincense file path of Aspose components or libary</param>
    ''' <param name="IsVIPVLD">Is a vip client?</param>
    ''' <param name="SaveName">the savename start string</param>
    ''' <param name="StartPage">the start page index</param>
    ''' <param name="EndPage">the end page index</param>
    ''' <param name="JpgQuality">the jpeg , tiff and webp quality value</param>
    ''' <param name="ToGray">whether to convert to gray image</param>
    ''' <param name="XResolution">the X resolution dpi value here is not be enabled.</param>
    ''' <param name="YResolution">the Y resolution dpi value here is not be enabled.</param>
    ''' <param name="SaveToGivenFilePath">a full path of the file target to save the images, and whether to save only specified page to the destination fiel</param>
    ''' <returns>if the function has a good returning, the return is 0</returns>
    Public Function ThreadForExtractAllImageFrames(InFile As String, SavePath As String, Ext As String, Optional AposeLincensFile As String = "", Optional IsVIPVLD As Boolean = False, Optional SaveName As String = "p", Optional StartPage As Integer = 1, Optional EndPage As Integer = 0, Optional JpgQuality As Integer = 80, Optional ToGray As Boolean = False, Optional XResolution As Integer = 600, Optional YResolution As Integer = 600, Optional SaveToGivenFilePath As String = "") As Integer
        ' This is cleared before the worker starts. Nothing in this method sets it back to
        ' True.
        ThreadHasExit = False

        ThreadFile = InFile
        ThreadSavepath = SavePath
        ThreadExt = Ext
        ThreadLincensFile = AposeLincensFile
        ThreadVLD = IsVIPVLD
        ThreadSavename = SaveName
        ThreadJpgQuality = JpgQuality
        ThreadStartpage = StartPage
        ThreadEndPage = EndPage
        ThreadTogray = ToGray
        ThreadSaveImgToGivenFile = SaveToGivenFilePath
        ThreadXRes = XResolution
        ThreadYRes = YResolution

        ' The worker takes no arguments, so every parameter is copied into shared fields
        ' first. Starting a second run before the worker has read them overwrites the first
        ' run's settings. The thread is a foreground thread, so the process stays alive until
        ' it ends. This method has no Return, so it always yields 0.
        Dim ExtractThread As New Threading.Thread(AddressOf ThreadForExtractAllImage)
        ExtractThread.Start()
    End Function


    Public Function GetSetExifTag(InputImagefile As String, ByRef TagID As EXIF_TAG, ByRef TagType As Integer, ByRef TagLen As Integer, ByRef TagValue As Object, Optional JpegQuality As Integer = 80, Optional ByRef SrcImg As Image = Nothing, Optional SetOutFile As String = "", Optional ByRef NoTip As Boolean = False, Optional ToGray As Boolean = False)
        'from an image file get a tagid property info or set tagid to niw value into an image, and then convert the image to gray format here &at last save to set out file as jpeg

        If SrcImg Is Nothing Then SrcImg = Image.FromFile(InputImagefile)

        If SetOutFile = "" Then 'to get tag
            ' An empty SetOutFile selects read mode. GetPropertyItem throws if the image lacks
            ' TagID, and no error handler is active yet on this path.
            TagLen = SrcImg.GetPropertyItem(TagID).Len
            TagType = SrcImg.GetPropertyItem(TagID).Type
            TagValue = ConvertByteArrayToString(SrcImg.GetPropertyItem(TagID).Value)
            SrcImg.Dispose()
            SrcImg = Nothing
            Return Nothing
        End If
        ' The clone is taken and the source disposed so that Image.FromFile releases its file
        ' lock. This lets SetOutFile be the same path as the input. A SrcImg passed in by the
        ' caller is disposed too and comes back as Nothing in both modes.
        Dim OImg As Image = SrcImg.Clone
        SrcImg.Dispose()
        SrcImg = Nothing

        ' PropertyItem has no public constructor, so an uninitialized one is made, as in
        ' ModifyExifInfo; every field is set below.
        Dim OPT As Imaging.PropertyItem = Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(Imaging.PropertyItem))
        OPT.Id = TagID
        Dim myByteArray As Byte() = Encoding.GetEncoding("GB2312").GetBytes(TagValue) 'to get byte stream
        OPT.Type = TagType
        OPT.Value = myByteArray
        ' Len is the value's byte count, as for every tag written in ModifyPhotoProperties and
        ' ModifyExifInfo.
        OPT.Len = OPT.Value.Length
        ' From here to the end of the method, On Error Resume Next stays in effect. A failed
        ' SetPropertyItem, save or Dispose is therefore skipped silently and MyImg is still
        ' returned.
        On Error Resume Next
        OImg.SetPropertyItem(OPT)

        MyImg = OImg.Clone

        SaveImageToFile(OImg, SetOutFile, JpegQuality, NoTip, ToGray, False, False, False) 'default save as jpeg format file
        On Error Resume Next
        OImg.Dispose()
        OImg = Nothing
        Return MyImg
    End Function


    Public Function ModifyPhotoProperties(InputFile As String, Optional NewTakenDateTime As String = "", Optional NewMaker As String = "", Optional NewModel As String = "", Optional Description As String = "", Optional SoftwareApp As String = "", Optional CopyRight As String = "", Optional OutFile As String = "", Optional ExifVersion As String = "", Optional UserComment As String = "", Optional Artist As String = "", Optional ByRef NoTip As Boolean = False) As Boolean
        'NewTakenDateTime format must be YYYY:MM:DD hh:mm:ss
        'CopyRight format must be 摄影者: %1, 著作权人: %2, All right reserved. !
        'After Run the code , the named file was modified for the exif values, 
        'EXIF_TAB,   ID,      TYPE,            LEN,       VALUE
        'DateTime,36867          2                19      DateTimeOriginal, here is save as NATURE DATE&TIME
        'DateTime, 306              2                19      DateTime,  here is file modifyed date&time for change projct
        'Orientation, 6               3                2         ImageOrientation,
        'Xresolution, 282          5                8         ImageHoriResolution,
        'YResolution,   283         5                8         ImageVertResolution,
        'ResolutionUnit,296         3                2         ImageResolutionUnit,
        'ColorSpace,40961        3                2         ImageColorSpace,
        'Copyright,33432           2               58        ImageCopyright,
        'ExifOffset,34665           4                4
        'Artist, 315                    2                2          ImageArtist,
        'YCbCRPositioning   531       3,               2          ImageYCbCrPositioning,
        'ExifVersion,36864                 7,                      4          ExifVersion  EXIF VERSION',

        'ExposureTime ,33434            5,                          8,                        EXPOSURE TIME'',
        'FNumbe0,33437,5,8,APERTUR,E
        'ExposureProgr,34850,3,2,EXPOSURE PR,OGRAM'ExposureBiasVa,37380,10,8,EXPOSURE,BIAS VA'LUE
        'MaxAperture,37381,5,8,MAX APERTU,REVALUE
        'MeteringMode,37383,3,2,METERING MO,DE'LightSource,37384,3,2,LI,GHT SOURCE
        'Flash,37385,3,2,FLAS,H
        'FocalLength,37386,5,8,F,OCAL LENG,THFlashPixVer,40960,7,4
        'ColorSpace,40961,3,2,COLOR S,PACE40962,3,2,EXIF IMAGE WIDTH
        '40963,3,2,EXIF IMAGE HEIGHT
        'ExifInterope,40965,4,4,I,NTEROP OFFSET'FocalPlaneXRes,41486,5,8
        'FocalPlaneYRes,41487,5,8,FOCALPLANE Y,RESO'LUTION
        'FocalPlaneRes,41488,3,2,FOC,AL PLANE R,ESOLUTION UNIT
        'SensingMethod,41495,3,2,SEN,SING METHOD'FileSource,41728,7,1FILE SOURCE
        'CustomRender,41985,3,2,CUSTOM RE,NDERED41986,3,2,EXPOSURE MODE
        'WhiteBalance,41987,3,2,WHITE BA,LANCE
        'DigitalZoomRa,41988,5,8,DIGITAL ZO,OM RATE'FocalLengthInFilm,41989,3,2
        'SceneCaptureTy,41990,3,2,SCENE CA,PTURE TYPE'Contrast,41992,3,2,CONTR,AST
        'Saturation, 41993,                  3,         2,        SATU,RATION
        'Sharpness, 41994,                  3,         2,        SHAR,PNESS
        'GPSLatitudeRef,1,                        2,        2,        GPS LATIT,UDE REF
        'GPSLatitude,2,                        5,,        24,        GPSLATIT,UDE
        'GpsLongitudeRef,3,                       2,,        2,        GP,S LONGITUDE REF
        'GpsLongitude,4,                      5,          24,       GPS LON,GITUDE'GpsAltitudeRef,5,Undefined,1,GPS,ALTITUDE REF
        'GpsAltitude,6,5,8,GPS ALTI,TUDE'GpsTime,7,5,24,GPSTIME(ATOMIC C,LOCK)
        'GpsProcessingMe,27,7,,GPSPROCESSING,METHOD'GpsDateStamp,29,2,12,GPS,DATE STAMP

        On Error Resume Next

        ' Under On Error Resume Next a failed load leaves MyImgs as Nothing instead of
        ' throwing. That is the only case the next check catches.
        Dim MyImgs As Bitmap = Image.FromFile(InputFile)

        If MyImgs Is Nothing Then Return False

        Dim pic As Bitmap = MyImgs.Clone
        MyImgs.Dispose()
        MyImgs = Nothing

        ' This turns a dash-separated date into the colon-separated form described above.
        NewTakenDateTime = Replace(NewTakenDateTime, "-", ":")
        Dim bt As Byte()

        ' Only tags already present in the photo are rewritten. A tag the image lacks is never
        ' added, even when its new value is non-empty. An empty argument leaves that tag
        ' unchanged.
        For Each OPT As Imaging.PropertyItem In pic.PropertyItems
            ' NewTakenDateTime is written to all three date tags checked here.
            If (OPT.Id = &H9004 Or OPT.Id = &H9003 Or OPT.Id = &H132) And NewTakenDateTime <> "" Then
                bt = Encoding.GetEncoding("GB2312").GetBytes(NewTakenDateTime)
                OPT.Value = bt
                OPT.Len = OPT.Value.Length
                On Error Resume Next
                pic.SetPropertyItem(OPT)
            ElseIf OPT.Id = &H10F And NewMaker <> "" Then
                bt = Encoding.GetEncoding("GB2312").GetBytes(NewMaker)
                OPT.Value = bt
                OPT.Len = OPT.Value.Length
                On Error Resume Next
                pic.SetPropertyItem(OPT)
            ElseIf OPT.Id = &H110 And NewModel <> "" Then
                bt = Encoding.GetEncoding("GB2312").GetBytes(NewModel)
                OPT.Value = bt
                OPT.Len = OPT.Value.Length
                On Error Resume Next
                pic.SetPropertyItem(OPT)
            ElseIf OPT.Id = &H10E And Description <> "" Then
                bt = Encoding.GetEncoding("GB2312").GetBytes(Description)
                OPT.Value = bt
                OPT.Len = OPT.Value.Length
                On Error Resume Next
                pic.SetPropertyItem(OPT)
            ElseIf OPT.Id = &H131 And SoftwareApp <> "" Then
                bt = Encoding.GetEncoding("GB2312").GetBytes(SoftwareApp)
                OPT.Value = bt
                OPT.Len = OPT.Value.Length
                On Error Resume Next
                pic.SetPropertyItem(OPT)
            ElseIf OPT.Id = &H8298 And CopyRight <> "" Then
                bt = Encoding.GetEncoding("GB2312").GetBytes(CopyRight)
                OPT.Value = bt
                OPT.Len = OPT.Value.Length
                On Error Resume Next
                pic.SetPropertyItem(OPT)
            ElseIf OPT.Id = &H9000 And ExifVersion <> "" Then
                bt = Encoding.GetEncoding("GB2312").GetBytes(ExifVersion)
                OPT.Value = bt
                OPT.Len = OPT.Value.Length
                On Error Resume Next
                pic.SetPropertyItem(OPT)
            ElseIf OPT.Id = &H9286 And UserComment <> "" Then
                bt = Encoding.GetEncoding("GB2312").GetBytes(UserComment)
                OPT.Value = bt
                OPT.Len = OPT.Value.Length
                On Error Resume Next
                pic.SetPropertyItem(OPT)
            ElseIf OPT.Id = &H13B And Artist <> "" Then
                bt = Encoding.GetEncoding("GB2312").GetBytes(Artist)
                OPT.Value = bt
                OPT.Len = OPT.Value.Length
                On Error Resume Next
                pic.SetPropertyItem(OPT)
            End If
        Next

        If OutFile <> "" Then
            ' On the disk-full error code 61, a report is shown unless NoTip is set, and the
            ' save is retried. The loop ends when the report returns True, when a different
            ' result occurs, or when NoTip becomes True. NoTip is ByRef and may be changed by
            ' ShowDiskFullReport.
            Do
                On Error Resume Next
                pic.Save(OutFile)
                If Err.Number = 61 And (Not NoTip) Then
                    If ShowDiskFullReport(OutFile.Substring(0, 1), NoTip) Then Exit Do
                End If
            Loop Until Err.Number <> 61 Or NoTip
        Else
            ' With no OutFile the input is overwritten in place. This works only because the
            ' loaded image was disposed after cloning, which released the file lock.
            pic.Save(InputFile)
        End If
        If Err.Number = 0 Then WriteJpegExif(pic.PropertyItems, If(OutFile <> "", OutFile, InputFile))

        pic.Dispose()
        pic = Nothing
        Return Err.Number = 0
    End Function

    Public Function ModifyExifInfo(InputFile As String, OutFile As String, Exifs As String, Optional PropValueSeparator As String = "%%%%", Optional JpgQuality As Integer = 80, Optional ShowErr As Boolean = False) As String

        Dim MyImgs, PicNew As Bitmap

        Dim ExifList() As String = Exifs.Split(vbCrLf)
        Dim lpt As Integer = ExifList.GetUpperBound(0)

        MyImgs = Image.FromFile(InputFile)

        PicNew = MyImgs.Clone()
        MyImgs.Dispose()
        MyImgs = Nothing

        Dim OPt As Imaging.PropertyItem = Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(Imaging.PropertyItem))
        Dim pts() As String
        For Each strs As String In ExifList
            pts = strs.Split(System.Convert.ToChar(vbTab))
            ' The value is everything after the third tab, so a value may itself contain tabs.
            ' The Len field from the input line is ignored and recalculated below.
            pts(3) = strs.Replace(pts(0) & vbTab & pts(1) & vbTab & pts(2) & vbTab, "")
            ' This restores the line breaks that the listing functions replaced with the
            ' separator.
            pts(3) = Replace(pts(3), PropValueSeparator, vbCrLf)

            ' The value is the listing functions' hex text, such as "53-6F-6E-79" for "Sony", and
            ' is turned back into those bytes.
            Dim bt = Runtime.Remoting.Metadata.W3cXsd2001.SoapHexBinary.Parse(pts(3).Replace("-", "")).Value
            OPt.Id = CInt(pts(0))
            OPt.Type = CShort(pts(1))
            OPt.Value = bt
            OPt.Len = OPt.Value.Length
            ' Once enabled, this also covers the following loop iterations, the save and the
            ' dispose. A malformed line or rejected tag is skipped without notice.
            On Error Resume Next
            PicNew.SetPropertyItem(OPt)
        Next
        SaveImageToFile(PicNew, OutFile, JpgQuality, ShowErr, False, False, False, False)
        On Error Resume Next
        PicNew.Dispose()
        PicNew = Nothing
    End Function


    Public Function GetExifsAndSetExifFromSource(InputFile As String, OutFile As String, Optional ExifFromFile As String = "", Optional JpgQuality As Integer = 80, Optional ShowErr As Boolean = False, Optional PropsItemLit As String = "ID-tab-Type-tab-len-tab-Value-CrLf") As String
        'from two files get the image exifs, then set the first image with the second image exifs, and then output the file
        Dim GetOnly As Boolean = (ExifFromFile = "")
        Dim MyImgs, MyImgExifs As Bitmap

        Dim Exifs As String = ""

        ' With no ExifFromFile, the method only lists the input's tags in ID, Type, Len, Value
        ' lines, and OutFile is ignored.
        If GetOnly Then
            MyImgs = Image.FromFile(InputFile)

            For Each OPt As Imaging.PropertyItem In MyImgs.PropertyItems
                Exifs &= OPt.Id & vbTab & OPt.Type & vbTab & OPt.Len & vbTab & Replace(ConvertByteArrayToString(OPt.Value), vbCrLf, "%%%%") & vbCrLf 'To get the setting property item info from the ini file, here PropValueSeparator is %%%% instead of vbcrlf

            Next

            MyImgs.Dispose()
            MyImgs = Nothing
            Return Exifs
        End If

        MyImgs = Image.FromFile(InputFile)
        Dim PicNew = CType(MyImgs.Clone, Bitmap)
        MyImgs.Dispose()
        MyImgs = Nothing

        MyImgExifs = Image.FromFile(ExifFromFile)

        ' SetPropertyItem adds a tag the target lacks or replaces one it has. Any tag the
        ' target rejects is skipped.
        For Each OPt As Imaging.PropertyItem In MyImgExifs.PropertyItems
            On Error Resume Next
            PicNew.SetPropertyItem(OPt)
        Next

        SaveImageToFile(PicNew, OutFile, JpgQuality, ShowErr, False, False, False, False)

        PicNew.Dispose()
        PicNew = Nothing
        ' ExifFromFile stays loaded, and therefore locked, until after the output is saved.
        MyImgExifs.Dispose()
        MyImgExifs = Nothing
    End Function

    Public Function GetPhotsExifs(InputFile As String, Optional PropsItemLit As String = "ID-tab-Type-tab-len-tab-Value-CrLf") As String
        'from a image file get the exifs

        Dim MyImg As Bitmap

        MyImg = Image.FromFile(InputFile)

        For Each OPt As Imaging.PropertyItem In MyImg.PropertyItems
            GetPhotsExifs &= OPt.Id & vbTab & OPt.Type & vbTab & OPt.Len & vbTab & Replace(ConvertByteArrayToString(OPt.Value), vbCrLf, "%%%%") & vbCrLf 'To get the setting property item info from the ini file, here PropValueSeparator is %%%% instead of vbcrlf

        Next

        MyImg.Dispose()
        MyImg = Nothing

    End Function

    ''' <summary>
    ''' To convert the String to byte array
    ''' </summary>
    ''' <param name="s">the string contents</param>
    ''' <returns>the byte array</returns>
    Public Function ConvertStrToByteArray(s As String) As Byte()
        ' GB2312 is the encoding used for every tag written in this class. Characters outside
        ' that code page become "?".
        Return Encoding.GetEncoding("GB2312").GetBytes(s)
    End Function

    ''' <summary>
    ''' To convert a byte array to a hexadecimal string
    ''' </summary>
    ''' <param name="btText">The byte stream to be converted</param>
    ''' <returns>the string content</returns>
    Public Function ConvertByteArrayToString(btText() As Byte) As String
        On Error Resume Next
        ' BitConverter renders bytes as dash-separated hex pairs, for example {&H41, &H0A}
        ' gives "41-0A". An empty array gives "". A Nothing array throws inside, and the error
        ' handler makes the function return Nothing.
        Return BitConverter.ToString(btText)

    End Function

    ''' <summary>
    ''' Get the Width and Height and page count of the file content to be valid for the defined file extentions
    ''' </summary>
    ''' <param name="InputFile">the file to be evaluated page count & width & height</param>
    ''' <param name="Width">the width of file</param>
    ''' <param name="Height">the height of the file</param>
    ''' <param name="PageIndex">the page index, ie. the index is greater than 0</param>
    ''' <param name="PagesCount">the total number of file</param>
    ''' <returns>the file extention</returns>
    Public Function GetFileWidHeightPages(InputFile As String, ByRef Width As Integer, ByRef Height As Integer, Optional PageIndex As Integer = 1, Optional ByRef PagesCount As Integer = 0) As String
        ' Extensions are matched with Contains, so ".docx", ".dotm", ".xlsx", ".pptx" and
        ' ".tiff" take the same branches as their shorter forms.
        Dim etx As String = System.IO.Path.GetExtension(InputFile).ToLower

        If etx.Contains(".pdf") Then
            Dim oDoc As New Aspose.Pdf.Document(InputFile)
            PagesCount = oDoc.Pages.Count
            Width = oDoc.Pages(PageIndex).PageInfo.Width
            Height = oDoc.Pages(PageIndex).PageInfo.Height
            oDoc.Dispose()
            oDoc = Nothing
        ElseIf etx.Contains(".doc") Or etx.Contains(".dot") Then
            Dim oDoc As New Aspose.Words.Document(InputFile)
            PagesCount = oDoc.PageCount
            ' An index below 1 or beyond the last page is clamped to PagesCount. The adjusted
            ' PageIndex is local and does not reach the caller.
            If PageIndex < 1 Or PageIndex > PagesCount Then PageIndex = PagesCount
            ' Fractional point sizes are rounded when stored in the Integer outputs.
            Width = oDoc.GetPageInfo(PageIndex - 1).WidthInPoints
            Height = oDoc.GetPageInfo(PageIndex - 1).HeightInPoints
            oDoc = Nothing
        ElseIf etx.Contains(".gif") Or etx.Contains(".tif") Then
            ' The file is read into memory first so the image does not keep it locked.
            Dim buffer As Byte() = File.ReadAllBytes(InputFile)
            Dim oMultiBmp As Bitmap = Image.FromStream(New MemoryStream(buffer))
            Dim objDimension As New Imaging.FrameDimension(oMultiBmp.FrameDimensionsList(0))
            PagesCount = oMultiBmp.GetFrameCount(objDimension)
            ' The caller's index starts at 1, while frames start at 0. Index 0, or one past
            ' the frame count, selects the last frame.
            PageIndex -= 1

            If PageIndex < 0 Or PageIndex > PagesCount - 1 Then PageIndex = PagesCount - 1
            oMultiBmp.SelectActiveFrame(objDimension, PageIndex)
            Width = oMultiBmp.Width
            Height = oMultiBmp.Height
            oMultiBmp.Dispose()
            oMultiBmp = Nothing
        ElseIf etx.Contains(".xls") Then
            Dim book As New Aspose.Cells.Workbook(InputFile)
            Dim Opts As New Aspose.Cells.Rendering.ImageOrPrintOptions
            'Only one sheet
            If Not PageIndex < 0 Then 'Sheet index by passed param

                ' Zoom is set to 100 before rendering so that the page count and size are
                ' measured at full scale.
                book.Worksheets(PageIndex - 1).PageSetup.Zoom = 100
                Dim sr As New Aspose.Cells.Rendering.SheetRender(book.Worksheets(PageIndex - 1), Opts)

                PagesCount = sr.PageCount
                Width = sr.GetPageSize(0).Width
                Height = sr.GetPageSize(0).Height
            Else 'All sheets pages
                ' A negative PageIndex sums the page counts of all sheets. Width and Height
                ' are overwritten on each pass, so the last sheet's values are kept.
                For Each sht As Aspose.Cells.Worksheet In book.Worksheets
                    sht.PageSetup.Zoom = 100
                    Dim sr As New Aspose.Cells.Rendering.SheetRender(sht, Opts)
                    PagesCount += sr.PageCount
                    Width = sr.GetPageSize(0).Width
                    Height = sr.GetPageSize(0).Height
                Next sht
            End If


            book.Dispose()
            book = Nothing
        ElseIf etx.Contains(".ppt") Or etx.Contains(".pot") Then
            Dim pres As New Aspose.Slides.Presentation(InputFile)
            PagesCount = pres.Slides.Count
            If PageIndex < 1 Or PageIndex > PagesCount Then PageIndex = PagesCount
            ' The size comes from the presentation's slide size. It is the same for every
            ' slide, whatever PageIndex is.
            Width = pres.SlideSize.Size.Width
            Height = pres.SlideSize.Size.Height
            pres = Nothing
        Else

            ' Any other extension is treated as a single-frame image file and always reports
            ' one page.
            Dim MyImgs As Bitmap = Image.FromFile(InputFile)
            Width = MyImgs.Width
            Height = MyImgs.Height
            MyImgs.Dispose()
            MyImgs = Nothing
            PagesCount = 1
        End If

    End Function

End Class
