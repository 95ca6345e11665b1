Imports System.Web
Imports Microsoft.VisualBasic
Imports System.Drawing
Imports System.Math
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Runtime.CompilerServices
Imports System.Reflection.Emit

Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Imports System.DateTime
Imports System.Net.NetworkInformation
Imports System.Threading.Thread

Imports System.Drawing.Printing
Imports System.Drawing.Imaging

Imports Microsoft.VisualBasic.Strings
Imports Microsoft.VisualBasic.MyServices

Imports System.Security.Permissions
Imports System.Security.AccessControl
Imports System.Security

Imports System.Threading.Timer
Imports System.Management

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpApplicationState
Imports System.Web.Caching
Imports System.Runtime.InteropServices.Marshal

Imports Microsoft.Win32

Imports ThoughtWorks.QRCode.Codec

Imports Gif.Components
Imports System.Windows.Forms
Imports System.Text.Encoding
Imports System.Web.Script.Serialization



Partial Public Class EvsaRexToolKits

    Private Structure IFD_Data
        ''' <summary>
        ''' Any 16-bit code read from a file can be stored here, even one with no member in
        ''' EXIF_TAG, because converting a number to an enum does not check it.
        ''' </summary>
        Public Tag_No As EXIF_TAG
        Public MakerNote As Boolean '如果为True,则指示已经处理了MakerNote相关的内容
        Public Data_Format As EXIF_DATA_FORMAT '数据类型
        ''' <summary>
        ''' This is a count of values, not bytes. The byte size is Components times the size of one
        ''' Data_Format item, e.g. 3 SHORTs of 2 bytes each = 6 bytes.
        ''' </summary>
        Public Components As Long '数据的数量
        ''' <summary>
        ''' Under TIFF rules, a value of 4 bytes or less is stored in this field itself, and larger
        ''' values sit at this offset from the TIFF header. Long holds the full unsigned 32-bit
        ''' range without going negative.
        ''' </summary>
        Public Offset_To_Value As Long '数据值的起始位置
        ''' <summary>
        ''' Object, so one field can carry the value of any data format.
        ''' </summary>
        Public Value As Object
    End Structure

    Private Structure IFD_Data_Values
        Dim BytVal As Byte
        Dim StrVal As String
        Dim IntVal As Integer
        Dim LngVal As Long
        Dim SngVal As Single
        Dim DblVal As Double
    End Structure




    '数据类型：EXIF 标准的数据格式编码（即 PropertyItem.Type）
    Public Enum EXIF_DATA_FORMAT
        UNSIGNED_BYTE = 1
        ASCII_STRINGS = 2
        UNSIGNED_SHORT = 3
        UNSIGNED_LONG = 4
        UNSIGNED_RATIONAL = 5
        SIGNED_BYTE = 6
        UNDEFINED = 7
        SIGNED_SHORT = 8
        SIGNED_LONG = 9
        SIGNED_RATIONAL = 10
        SINGLE_FLOAT = 11
        DOUBLE_FLOAT = 12
    End Enum

    Structure LOGFont
        Dim lfHeight, lfWidth, lfEscapement, lfOrientation, lfWeight As Integer
        ''' <summary>
        ''' These fields are String, so each needs converting before it can be used as a number.
        ''' </summary>
        Dim lfItalic, lfUnderline, lfStrikeOut, lfCharSet, lfOutPrecision, lfClipPrecision, lfQuality, lfPitchAndFamily As String
        Dim lfFaceName As String

    End Structure

    ''' <summary>
    ''' Several members repeat a code (XResolution2, YResolution2, ResolutionUnit2,
    ''' YCbCrCoeffecients, YCbCrPositioning2 and ReferenceBlackWhite2 match earlier members). For
    ''' such a value, ToString or Enum.GetName may return either name, so compare numeric values
    ''' rather than names.
    ''' </summary>
    Public Enum EXIF_TAG
        ImageDescription = &H10E '图像的描述 
        Make = &H10F '拍摄设备制造商名称 
        Model = &H110 '拍摄设备的型号名称 
        Orientation = &H112 '被拍摄图像相对于照相机的方向 
        XResolution = &H11A '(以 XResolutionUnit 为单位的)图像的宽度分辨率 
        YResolution = &H11B '(以 YResolutionUnit 为单位的)图像的高度分辨率 
        ResolutionUnit = &H128 '图像分辨率单位 
        Software = &H131 '软件名/固件版本 
        DateTime = &H132 '最后编辑图像的日期和时间，格式为"YYYY:MM:DD HH:MM:SS," 
        WhitePoint = &H13E '图像的白点色度（白色点色度） 
        PrimaryChromaticities = &H13F '图像的红色、绿色和蓝色原色的色度（原始色度） 
        YCbCrCoefficients = &H211 '从 RGB 到 YCbCr 图像数据的转换中使用的矩阵系数 
        YCbCrPositioning = &H213 '像素部件的 YCbCr 采样的位置 
        ReferenceBlackWhite = &H214 '图像的引用黑/白值 
        CopyRight = &H8298 '版权信息 
        ''' <summary>
        ''' ExifOffset, GPSInfo and ExifInteroperabilityOffset hold the offset of another IFD rather
        ''' than a value to show. That IFD has to be followed to reach the tags it holds.
        ''' </summary>
        ExifOffset = &H8769 '交换格式数据的指针 
        ExposureTime = &H829A '曝光时间，即快门速度，单位为秒 
        FNumber = &H829D 'F 数 
        ExposureProgram = &H8822 '曝光程序 
        ISOSpeedRatings = &H8827 'ISO 速度等级 
        ExifVersion = &H9000 'Exif 版本 
        DateTimeOriginal = &H9003 '最初生成数据的日期和时间，格式为"YYYY:MM:DD HH:MM:SS," 
        DateTimeDigitized = &H9004 '数字化数据的日期和时间，格式为"YYYY:MM:DD HH:MM:SS," 
        ComponentsConfiguration = &H9101 '每个部件的含义 
        CompressedBitsPerPixel = &H9102 '图像压缩模式 
        ShutterSpeedValue = &H9201 '快门速度，单位为 APEX(Additive System of Photographic Exposure，摄影曝光相加系统) 
        ApertureValue = &H9202 '镜头光圈，单位为 APEX 
        BrightnessValue = &H9203 '亮度，单位为 APEX 
        ExposureBiasValue = &H9204 '曝光补偿，单位为 APEX 
        MaxApertureValue = &H9205 '镜头的最小F数，单位为 APEX 
        SubjectDistance = &H9206 '被摄物体的距离，单位为米 
        MeteringMode = &H9207 '测光模式 
        LightSource = &H9208 '光源 
        Flash = &H9209 '闪光 
        FocalLength = &H920A '镜头的实际焦距，单位为毫米 
        MakerNote = &H927C '供制造商使用的制造商注释 
        UserComment = &H9286 '用户注释 
        SubsecTime = &H9290 'DateTime 标记的毫秒数 
        SubsecTimeOriginal = &H9291 'DateTimeOriginal 标记（即数据首次生成的时刻）的毫秒数 
        SubsecTimeDigitized = &H9292 'DateTimeDigitized 标记（即数字化数据的时刻）的毫秒数 
        FlashPixVersion = &HA000 '支持的 FlashPix 版本 
        ColorSpace = &HA001 '色彩空间信息 
        ExifImageWidth = &HA002 '实际的图像宽度 
        ExifImageHeight = &HA003 '实际的图像高度 
        RelatedSoundFile = &HA004 '相关的声音文件 
        ExifInteroperabilityOffset = &HA005 '互操作偏移标记 
        FocalPlaneXResolution = &HA20E '焦平面上以 FocalPlaneResolutionUnit 为单位的 X 分辨率 
        FocalPlaneYResolution = &HA20F '焦平面上以 FocalPlaneResolutionUnit 为单位的 Y 分辨率 
        FocalPlaneResolutionUnit = &HA210 '当记录焦平面的分辨率时所使用的单位 
        ExposureIndex = &HA215 '选择相机的曝光时所用的曝光索引 
        SensingMethod = &HA217 '图像传感器类型 
        FileSource = &HA300 '图像来源 
        SceneType = &HA301 '场景类型 
        CFAPattern = &HA302 'CFA 图像传感器的色彩滤波器阵列（CFA，Color Filter Array）的几何模式 

        '交换格式文件中的互操作标记 
        InteroperabilityIndex = &H1 '互操作标识 
        ''' <summary>
        ''' Codes &amp;H1 and &amp;H2 carry these meanings only inside the IFD reached through
        ''' ExifInteroperabilityOffset.
        ''' </summary>
        InteroperabilityVersion = &H2 '互操作版本 
        RelatedImageFileFormat = &H1000 '相关图像文件的格式 
        RelatedImageWidth = &H1001 '相关图像的宽度 
        RelatedImageLength = &H1002 '相关图像的高度 
        ImageWidth = &H100 'JPEG 热图像的宽度 
        ImageHeight = &H101 'JPEG 热图像的高度 
        BitsPerSample = &H102 '每个部件的位数 
        Compression = &H103 'JPEG 热图像的压缩方案 
        PhotometricInterpretation = &H106 'JPEG 热图像的像素分量 
        StripOffsets = &H111 '图像数据位置 
        SamplePerPixel = &H115 '每个像素的部件数 
        RowsPerStrip = &H116 '每个条带的行数 
        StripByteCounts = &H117 '压缩数据的每个条带的字节数 
        ''' <summary>
        ''' Equal to XResolution, so in a Select Case over EXIF_TAG a branch for either member also
        ''' catches the other, and the first matching Case wins.
        ''' </summary>
        XResolution2 = &H11A 'JPEG 热图像的 X 轴方向分辨率 
        YResolution2 = &H11B 'JPEG 热图像的 Y 轴方向分辨率 
        PlanarConfiguration = &H11C '图像数据的安排 
        ResolutionUnit2 = &H128 'JPEG 热图像的分辨率单位 
        JPEGInterchangeFormat = &H201 'JPEG 热图像的开始字节（SOI）的偏移 
        JPEGInterchangeFormatLength = &H202 'JPEG 热图像的字节数 
        YCbCrCoeffecients = &H211 '颜色空间变换矩阵系数 
        YCbCrSubSampling = &H212 '色度（例如 Cb，Cr）向下采样 
        YCbCrPositioning2 = &H213 '色度和亮度部件的位置 
        ReferenceBlackWhite2 = &H214 '求出参考黑点和参考白点的值 

        NewSubfileType = &HFE 'IFD 标记 
        SubfileType = &HFF 'IFD 标记 
        TransferFunction = &H12D '转换函数 
        artist = &H13B '创作者姓名 
        Predictor = &H13D '预测量 
        TileWidth = &H142 '每片图块像素的宽度 
        TileLength = &H143 '每片图块像素的高度 
        TileOffsets = &H144 '每片图块的字节偏移 
        TileByteCounts = &H145 '每片图块的字节数 
        SubIFDs = &H14A '子 IFD 
        JPEGTables = &H15B 'JPEG 压缩表 
        CFARepeatPatternDim = &H828D 'CFA 图案维度 
        CFAPattern2 = &H828E 'CFA 图案 
        BatteryLevel = &H828F '电池电量 
        IPTC_NAA = &H83BB 'IPTC/NAA 
        InterColorProfile = &H8773 '国际颜色协会的颜色分布图数据 
        SpectralSensitivity = &H8824 '光谱灵敏度 
        GPSInfo = &H8825 'GPS IFD 标记 
        OECF = &H8828 '光电转换函数 
        Interlace = &H8829 '行隔行扫描 
        TimeZoneOffset = &H882A '时区的偏移量 
        SelfTimerMode = &H882B '自拍模式 
        FlashEnergy = &H920B '闪光强度，单位为烛光每平方英寸(BCPS) 
        SpatialFrequencyResponse = &H920C '空间频率响应，单位为周/mm 
        Noise = &H920D '噪音 
        ImageNumber = &H9211 '图像编号 
        SecurityClassification = &H9212 '安全等级 
        ImageHistory = &H9213 '图像历史 
        SubjectLocation = &H9214 '主体位置 
        ExposureIndex2 = &H9215 '曝光指数 
        TIFFEPStandardID = &H9216 'TIFF/EP 标准 
        FlashEnergy2 = &HA20B 'CCD/CMOS 的闪光能量 
        SpatialFrequencyResponse2 = &HA20C 'CCD/CMOS 的空间频率响应 
        SubjectLocation2 = &HA214 '主体位置 
    End Enum


End Class
