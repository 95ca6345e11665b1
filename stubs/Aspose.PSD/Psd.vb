' Stand-in for Aspose.PSD (a paid library that can't be had): only the types and members the parts call.
Namespace Global.Aspose.PSD
    Public Class License
        Public Sub SetLicense(licenseName As String)
            Throw New InvalidOperationException("No licence for Aspose.PSD: the stand-in runs only as a trial.")
        End Sub
    End Class

    Partial Public Class ImageOptionsBase
    End Class

    Partial Public Class Image
        Implements IDisposable
        Public Shared Function Load(filePath As String) As Image
            Throw New NotImplementedException()
        End Function
        Public Overridable ReadOnly Property Width As Integer
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Overridable ReadOnly Property Height As Integer
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Overridable Sub Resize(newWidth As Integer, newHeight As Integer)
            Throw New NotImplementedException()
        End Sub
        Public Overridable Sub Save(filePath As String, options As ImageOptionsBase)
            Throw New NotImplementedException()
        End Sub
        Public Overridable Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Partial Public Class RasterImage
        Inherits Image
    End Class
End Namespace

Namespace Global.Aspose.PSD.FileFormats.Psd
    Public Enum ColorModes
        Bitmap = 0
        Grayscale = 1
        Indexed = 2
        Rgb = 3
        Cmyk = 4
    End Enum

    Partial Public Class PsdImage
        Inherits RasterImage
        Public Sub New(width As Integer, height As Integer)
            Throw New NotImplementedException()
        End Sub
        Public Property Layers As Layers.Layer()
    End Class
End Namespace

Namespace Global.Aspose.PSD.FileFormats.Psd.Layers
    Partial Public Class Layer
        Inherits RasterImage
        Public Sub New(stream As Stream)
            Throw New NotImplementedException()
        End Sub
        Public Property Opacity As Byte = 255
        Public Property Left As Integer
        Public Property Top As Integer
        Public Property BlendModeKey As Core.Blending.BlendMode = Core.Blending.BlendMode.Normal
        Public Sub Rotate(angle As Single)
            Throw New NotImplementedException()
        End Sub
    End Class
End Namespace

Namespace Global.Aspose.PSD.FileFormats.Core.Blending
    Public Enum BlendMode
        Absent
        Color
        ColorBurn
        ColorDodge
        Darken
        DarkerColor
        Difference
        Dissolve
        Divide
        Exclusion
        HardLight
        HardMix
        Hue
        LighterColor
        Lighten
        LinearBurn
        LinearDodge
        LinearLight
        Luminosity
        Multiply
        Normal
        Overlay
        Passthrough
        PinLight
        Saturation
        Screen
        SoftLight
        Subtract
        VividLight
    End Enum
End Namespace

Namespace Global.Aspose.PSD.FileFormats.Png
    Public Enum PngColorType
        Grayscale = 0
        Truecolor = 2
        IndexedColor = 3
        GrayscaleWithAlpha = 4
        TruecolorWithAlpha = 6
    End Enum
End Namespace

Namespace Global.Aspose.PSD.FileFormats.Tiff.Enums
    Public Enum TiffExpectedFormat
        [Default]
    End Enum
End Namespace

Namespace Global.Aspose.PSD.ImageOptions
    Partial Public Class PsdOptions
        Inherits ImageOptionsBase
        Public Property ColorMode As FileFormats.Psd.ColorModes = FileFormats.Psd.ColorModes.Rgb
        Public Property ChannelBitsCount As Short = 8
    End Class

    Partial Public Class PngOptions
        Inherits ImageOptionsBase
        Public Property ColorType As FileFormats.Png.PngColorType = FileFormats.Png.PngColorType.TruecolorWithAlpha
        Public Property BitDepth As Byte = 8
    End Class

    Partial Public Class JpegOptions
        Inherits ImageOptionsBase
        Public Property Quality As Integer = 75
        Public Property BitsPerChannel As Byte = 8
    End Class

    Partial Public Class GifOptions
        Inherits ImageOptionsBase
        Public Property BackgroundColorIndex As Byte
    End Class

    Partial Public Class TiffOptions
        Inherits ImageOptionsBase
        Public Sub New(expectedFormat As FileFormats.Tiff.Enums.TiffExpectedFormat)
        End Sub
    End Class

    Partial Public Class BmpOptions
        Inherits ImageOptionsBase
        Public Property BitsPerPixel As Integer = 24
    End Class
End Namespace
