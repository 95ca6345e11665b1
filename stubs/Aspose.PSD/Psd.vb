' Stand-in for Aspose.PSD (a paid library that can't be had): only the types and members the parts call. Layers are composed per pixel (Compose.vb) and written through System.Drawing; .psd files are read and written by a plain stand-in of their own (PsdFile.vb) that holds only the flat composite, no layers.
Imports Gdi = System.Drawing
Imports Gdi2D = System.Drawing.Drawing2D
Imports GdiImaging = System.Drawing.Imaging

Namespace Global.Aspose.PSD
    ''' <summary>No licence file can be had, so SetLicense always refuses.</summary>
    Public Class License
        Public Sub SetLicense(licenseName As String)
            Throw New InvalidOperationException("No licence for Aspose.PSD: the stand-in runs only as a trial.")
        End Sub
    End Class

    ''' <summary>Writes 32-bit ARGB pixels (row by row) to a file in the form the options ask for (Write.vb).</summary>
    Partial Public MustInherit Class ImageOptionsBase
        Friend MustOverride Sub Write(argb As Integer(), width As Integer, height As Integer, filePath As String)
    End Class

    Partial Public MustInherit Class Image
        Implements IDisposable

        ''' <summary>A picture file (.psd through its composite, or any format System.Drawing reads) as a PsdImage of one layer.</summary>
        Public Shared Function Load(filePath As String) As Image
            Using s As New FileStream(filePath, FileMode.Open, FileAccess.Read)
                Dim layer As New FileFormats.Psd.Layers.Layer(s)
                Dim img As New FileFormats.Psd.PsdImage(layer.Width, layer.Height)
                img.Layers = {layer}
                Return img
            End Using
        End Function

        Public MustOverride ReadOnly Property Width As Integer
        Public MustOverride ReadOnly Property Height As Integer
        Public MustOverride Sub Resize(newWidth As Integer, newHeight As Integer)

        ''' <summary>The pixels as 32-bit ARGB values, Width x Height, row by row.</summary>
        Friend MustOverride Function GetArgb() As Integer()

        Public Sub Save(filePath As String, options As ImageOptionsBase)
            options.Write(GetArgb(), Width, Height, filePath)
        End Sub

        Public Overridable Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Partial Public MustInherit Class RasterImage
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

    ''' <summary>A transparent canvas; its layers, bottom first, are composed when it is saved, and scaled to the size Resize gave.</summary>
    Partial Public Class PsdImage
        Inherits RasterImage
        Private ReadOnly canvasWidth, canvasHeight As Integer
        Private outWidth, outHeight As Integer

        Public Sub New(width As Integer, height As Integer)
            canvasWidth = width : canvasHeight = height
            outWidth = width : outHeight = height
        End Sub

        Public Property Layers As Layers.Layer() = {}

        Public Overrides ReadOnly Property Width As Integer
            Get
                Return outWidth
            End Get
        End Property

        Public Overrides ReadOnly Property Height As Integer
            Get
                Return outHeight
            End Get
        End Property

        Public Overrides Sub Resize(newWidth As Integer, newHeight As Integer)
            outWidth = newWidth : outHeight = newHeight
        End Sub

        Friend Overrides Function GetArgb() As Integer()
            Dim argb As Integer() = Compose.Flatten(canvasWidth, canvasHeight, Layers)
            If outWidth = canvasWidth AndAlso outHeight = canvasHeight Then Return argb
            Using composite As Gdi.Bitmap = Pixels.ToBitmap(argb, canvasWidth, canvasHeight),
                  scaled As Gdi.Bitmap = Pixels.Scale(composite, outWidth, outHeight)
                Return Pixels.Read(scaled)
            End Using
        End Function

        Public Overrides Sub Dispose()
            For Each layer As Layers.Layer In Layers
                If layer IsNot Nothing Then layer.Dispose()
            Next
        End Sub
    End Class
End Namespace

Namespace Global.Aspose.PSD.FileFormats.Psd.Layers
    ''' <summary>A picture placed on the canvas at Left, Top, laid over the layers below it with its Opacity and BlendModeKey.</summary>
    Partial Public Class Layer
        Inherits RasterImage
        Friend Bitmap As Gdi.Bitmap

        ''' <summary>Reads the picture from the stream's position on: a .psd (its composite) or any format System.Drawing reads.</summary>
        Public Sub New(stream As Stream)
            Dim ms As New MemoryStream()
            stream.CopyTo(ms)
            Dim bytes As Byte() = ms.ToArray()
            If PsdFile.IsPsd(bytes) Then
                Dim w, h As Integer
                Dim argb As Integer() = PsdFile.Read(bytes, w, h)
                Bitmap = Pixels.ToBitmap(argb, w, h)
            Else
                Using source As New Gdi.Bitmap(New MemoryStream(bytes))
                    Bitmap = New Gdi.Bitmap(source.Width, source.Height, GdiImaging.PixelFormat.Format32bppArgb)
                    Using g As Gdi.Graphics = Gdi.Graphics.FromImage(Bitmap)
                        g.CompositingMode = Gdi2D.CompositingMode.SourceCopy
                        g.DrawImage(source, New Gdi.Rectangle(0, 0, source.Width, source.Height))
                    End Using
                End Using
            End If
        End Sub

        ''' <summary>0 (clear) to 255 (opaque); it scales each pixel's own alpha.</summary>
        Public Property Opacity As Byte = 255
        Public Property Left As Integer
        Public Property Top As Integer
        Public Property BlendModeKey As Core.Blending.BlendMode = Core.Blending.BlendMode.Normal

        Public Overrides ReadOnly Property Width As Integer
            Get
                Return Bitmap.Width
            End Get
        End Property

        Public Overrides ReadOnly Property Height As Integer
            Get
                Return Bitmap.Height
            End Get
        End Property

        Public Overrides Sub Resize(newWidth As Integer, newHeight As Integer)
            Dim scaled As Gdi.Bitmap = Pixels.Scale(Bitmap, newWidth, newHeight)
            Bitmap.Dispose()
            Bitmap = scaled
        End Sub

        ''' <summary>Turns the picture clockwise by angle degrees about its centre, which stays in place; the layer grows to hold the
        ''' turned picture, with transparent corners.</summary>
        Public Sub Rotate(angle As Single)
            Dim w As Integer = Bitmap.Width, h As Integer = Bitmap.Height
            Dim rad As Double = angle * Math.PI / 180
            Dim c As Double = Math.Abs(Math.Cos(rad)), s As Double = Math.Abs(Math.Sin(rad))
            Dim nw As Integer = CInt(Math.Ceiling(Math.Round(w * c + h * s, 6)))
            Dim nh As Integer = CInt(Math.Ceiling(Math.Round(w * s + h * c, 6)))
            Dim turned As New Gdi.Bitmap(nw, nh, GdiImaging.PixelFormat.Format32bppArgb)
            Using g As Gdi.Graphics = Gdi.Graphics.FromImage(turned)
                g.InterpolationMode = Gdi2D.InterpolationMode.HighQualityBicubic
                g.PixelOffsetMode = Gdi2D.PixelOffsetMode.HighQuality
                g.TranslateTransform(nw / 2.0F, nh / 2.0F)
                g.RotateTransform(angle)
                g.TranslateTransform(-w / 2.0F, -h / 2.0F)
                g.DrawImage(Bitmap, New Gdi.Rectangle(0, 0, w, h))
            End Using
            Bitmap.Dispose()
            Bitmap = turned
            Left -= (nw - w) \ 2
            Top -= (nh - h) \ 2
        End Sub

        Friend Overrides Function GetArgb() As Integer()
            Return Pixels.Read(Bitmap)
        End Function

        Public Overrides Sub Dispose()
            If Bitmap IsNot Nothing Then Bitmap.Dispose()
            Bitmap = Nothing
        End Sub
    End Class
End Namespace

Namespace Global.Aspose.PSD.FileFormats.Core.Blending
    ''' <summary>How a layer's colour meets the colour below it (Compose.vb). Passthrough and Absent, which mean something only for
    ''' layer groups, compose as Normal.</summary>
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
