' Stand-in for Aspose.Imaging (a paid library that can't be had): the types and members the parts call, drawn with System.Drawing.
Imports Gdi = System.Drawing
Imports Gdi2D = System.Drawing.Drawing2D
Imports GdiImaging = System.Drawing.Imaging

Namespace Global.Aspose.Imaging
    ''' <summary>No licence file can be had, so SetLicense always refuses.</summary>
    Partial Public Class License
        ''' <summary>
        ''' Every call throws here, whatever the name; Aspose.Imaging throws only when the licence
        ''' cannot be found or is not valid, and otherwise applies it.
        ''' </summary>
        Public Sub SetLicense(licenseName As String)
            Throw New InvalidOperationException("Aspose.Imaging licence refused: " & licenseName)
        End Sub
    End Class

    ''' <summary>An image held as a 32-bit ARGB bitmap, with the format it is saved in by Save(path).</summary>
    Partial Public Class Image
        Implements IDisposable
        Friend Bitmap As Gdi.Bitmap
        Friend Format As GdiImaging.ImageFormat = GdiImaging.ImageFormat.Png
        Friend Options As ImageOptionsBase

        Friend Sub New(width As Integer, height As Integer)
            Bitmap = New Gdi.Bitmap(width, height, GdiImaging.PixelFormat.Format32bppArgb)
        End Sub

        ''' <summary>Reads any format System.Drawing decodes; the file is not held open.</summary>
        Public Shared Function Load(filePath As String) As Image
            ' Only formats that System.Drawing decodes can be read here, and only a PNG gives a
            ' PngImage, with every other format giving a plain RasterImage; Aspose.Imaging reads
            ' more formats, such as PSD and SVG, and returns a class for each, so a BMP gives a
            ' BmpImage and a JPEG a JpegImage.
            Using source As New Gdi.Bitmap(New MemoryStream(File.ReadAllBytes(filePath)))
                Dim img As Image = If(source.RawFormat.Equals(GdiImaging.ImageFormat.Png),
                    New FileFormats.Png.PngImage(source.Width, source.Height), New RasterImage(source.Width, source.Height))
                img.Format = If(source.RawFormat.Equals(GdiImaging.ImageFormat.MemoryBmp), GdiImaging.ImageFormat.Png, New GdiImaging.ImageFormat(source.RawFormat.Guid))
                Using g As Gdi.Graphics = Gdi.Graphics.FromImage(img.Bitmap)
                    g.DrawImage(source, New Gdi.Rectangle(0, 0, source.Width, source.Height))
                End Using
                Return img
            End Using
        End Function

        ''' <summary>A transparent canvas that Save(path) writes as the options say.</summary>
        Public Shared Function Create(options As ImageOptionsBase, width As Integer, height As Integer) As Image
            ' options.Source is ignored here, so nothing is opened or written until Save(path) is
            ' called; in Aspose.Imaging the new image is bound to that source, a FileCreateSource
            ' file or a StreamSource stream, and is later saved into it.
            Dim img As New RasterImage(width, height)
            img.Options = options
            img.Format = options.GdiFormat
            Return img
        End Function

        Public ReadOnly Property Width As Integer
            Get
                Return Bitmap.Width
            End Get
        End Property

        Public ReadOnly Property Height As Integer
            Get
                Return Bitmap.Height
            End Get
        End Property

        Public ReadOnly Property Bounds As Rectangle
            Get
                Return New Rectangle(0, 0, Width, Height)
            End Get
        End Property

        Public Sub Save(filePath As String)
            If Options IsNot Nothing Then
                Save(filePath, Options)
            Else
                Bitmap.Save(filePath, Format)
            End If
        End Sub

        Public Sub Save(filePath As String, options As ImageOptionsBase)
            Using b As Gdi.Bitmap = options.Prepare(Bitmap)
                b.Save(filePath, options.GdiFormat)
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Bitmap IsNot Nothing Then Bitmap.Dispose()
            Bitmap = Nothing
        End Sub
    End Class

    Partial Public Class RasterImage
        Inherits Image

        Friend Sub New(width As Integer, height As Integer)
            MyBase.New(width, height)
        End Sub

        Public ReadOnly Property IsCached As Boolean = True

        ''' <summary>The pixels are always in memory.</summary>
        Public Sub CacheData()
        End Sub
    End Class

    Partial Public MustInherit Class ImageOptionsBase
        Public Property Source As Sources.Source

        Friend MustOverride ReadOnly Property GdiFormat As GdiImaging.ImageFormat

        ''' <summary>A copy of the pixels in the form the options ask for.</summary>
        Friend MustOverride Function Prepare(pixels As Gdi.Bitmap) As Gdi.Bitmap
    End Class

    Public Structure Point
        Public Property X As Integer
        Public Property Y As Integer
        Public Sub New(x As Integer, y As Integer)
            Me.X = x : Me.Y = y
        End Sub
    End Structure

    Public Structure RectangleF
        Public Property X As Single
        Public Property Y As Single
        Public Property Width As Single
        Public Property Height As Single
        Public Sub New(x As Single, y As Single, width As Single, height As Single)
            Me.X = x : Me.Y = y : Me.Width = width : Me.Height = height
        End Sub
        Friend Function ToGdi() As Gdi.RectangleF
            Return New Gdi.RectangleF(X, Y, Width, Height)
        End Function
    End Structure

    Public Structure Rectangle
        Public Property X As Integer
        Public Property Y As Integer
        Public Property Width As Integer
        Public Property Height As Integer
        Public Sub New(x As Integer, y As Integer, width As Integer, height As Integer)
            Me.X = x : Me.Y = y : Me.Width = width : Me.Height = height
        End Sub
        Public Shared Widening Operator CType(r As Rectangle) As RectangleF
            Return New RectangleF(r.X, r.Y, r.Width, r.Height)
        End Operator
        Friend Function ToGdi() As Gdi.Rectangle
            Return New Gdi.Rectangle(X, Y, Width, Height)
        End Function
    End Structure

    Partial Public Structure Color
        Public Property A As Byte
        Public Property R As Byte
        Public Property G As Byte
        Public Property B As Byte
        Public Shared ReadOnly Property Transparent As Color
            Get
                Return FromArgb(0, 255, 255, 255)
            End Get
        End Property
        Public Shared Function FromArgb(alpha As Integer, red As Integer, green As Integer, blue As Integer) As Color
            Return New Color With {.A = alpha, .R = red, .G = green, .B = blue}
        End Function
        Friend Function ToGdi() As Gdi.Color
            Return Gdi.Color.FromArgb(A, R, G, B)
        End Function
    End Structure

    Partial Public NotInheritable Class ColorTranslator
        ''' <summary>"#RRGGBB", "#RGB" or a colour name, as HTML writes them.</summary>
        Public Shared Function FromHtml(htmlColor As String) As Color
            Dim c As Gdi.Color = Gdi.ColorTranslator.FromHtml(htmlColor)
            Return Color.FromArgb(c.A, c.R, c.G, c.B)
        End Function
    End Class

    <Flags>
    Public Enum FontStyle
        Regular = 0
        Bold = 1
        Italic = 2
        Underline = 4
        Strikeout = 8
    End Enum

    ''' <summary>A font whose size is in points.</summary>
    Partial Public Class Font
        Public Sub New(familyName As String, emSize As Single, style As FontStyle)
            Me.FamilyName = familyName : Me.Size = emSize : Me.Style = style
        End Sub
        Public ReadOnly Property FamilyName As String
        Public ReadOnly Property Size As Single
        Public ReadOnly Property Style As FontStyle
    End Class

    Partial Public Class StringFormat
    End Class

    Public Enum GraphicsUnit
        World = 0
        Display = 1
        Pixel = 2
        Point = 3
    End Enum

    Public Enum ColorMatrixFlag
        [Default] = 0
        SkipGrays = 1
        AltGrays = 2
    End Enum

    Public Enum ColorAdjustType
        [Default] = 0
        Bitmap = 1
        Brush = 2
        Pen = 3
        Text = 4
    End Enum

    ''' <summary>A 5×5 colour matrix, the identity when made.</summary>
    Partial Public Class ColorMatrix
        Friend ReadOnly Native As New GdiImaging.ColorMatrix()
        Public Property Matrix33 As Single
            Get
                Return Native.Matrix33
            End Get
            Set(value As Single)
                Native.Matrix33 = value
            End Set
        End Property
    End Class

    Partial Public Class ImageAttributes
        Friend ReadOnly Native As New GdiImaging.ImageAttributes()
        Public Sub SetColorMatrix(newColorMatrix As ColorMatrix, mode As ColorMatrixFlag, type As ColorAdjustType)
            Native.SetColorMatrix(newColorMatrix.Native, CType(mode, GdiImaging.ColorMatrixFlag), CType(type, GdiImaging.ColorAdjustType))
        End Sub
    End Class

    ''' <summary>Shapes in one figure join into one outline; IsClosed closes it.</summary>
    Partial Public Class Figure
        Friend ReadOnly Shapes As New List(Of Shape)
        Public Property IsClosed As Boolean
        Public Sub AddShape(shape As Shape)
            Shapes.Add(shape)
        End Sub
    End Class

    ''' <summary>Figures filled with the alternate rule, so a shape inside another is a hole.</summary>
    Partial Public Class GraphicsPath
        Friend ReadOnly Figures As New List(Of Figure)
        Public Sub AddFigure(figure As Figure)
            Figures.Add(figure)
        End Sub
        Public Sub AddPath(addingPath As GraphicsPath)
            Figures.AddRange(addingPath.Figures)
        End Sub
        Friend Function ToGdi() As Gdi2D.GraphicsPath
            Dim p As New Gdi2D.GraphicsPath(Gdi2D.FillMode.Alternate)
            For Each f As Figure In Figures
                p.StartFigure()
                For Each s As Shape In f.Shapes
                    s.AddTo(p)
                Next
                If f.IsClosed Then p.CloseFigure()
            Next
            Return p
        End Function
    End Class

    Partial Public Class Region
        Friend ReadOnly Path As GraphicsPath
        Public Sub New(path As GraphicsPath)
            Me.Path = path
        End Sub
    End Class

    Partial Public MustInherit Class Brush
        Friend MustOverride Function ToGdi() As Gdi.Brush
    End Class

    ''' <summary>Draws on an image's pixels at once.</summary>
    Partial Public Class Graphics
        Private ReadOnly g As Gdi.Graphics
        Private clipRegion As Region

        Public Sub New(sourceImage As Image)
            g = Gdi.Graphics.FromImage(sourceImage.Bitmap)
            g.SmoothingMode = Gdi2D.SmoothingMode.AntiAlias
            g.PixelOffsetMode = Gdi2D.PixelOffsetMode.Half
        End Sub

        Public Property Clip As Region
            Get
                Return clipRegion
            End Get
            Set(value As Region)
                clipRegion = value
                If value Is Nothing Then g.ResetClip() Else g.Clip = New Gdi.Region(value.Path.ToGdi())
            End Set
        End Property

        Public Sub Clear(color As Color)
            g.Clear(color.ToGdi())
            g.Flush(Gdi2D.FlushIntention.Sync)
        End Sub

        Public Sub FillPath(brush As Brush, path As GraphicsPath)
            Using b As Gdi.Brush = brush.ToGdi(), p As Gdi2D.GraphicsPath = path.ToGdi()
                g.FillPath(b, p)
            End Using
            g.Flush(Gdi2D.FlushIntention.Sync)
        End Sub

        Public Sub DrawImage(sourceImage As Image, point As Point)
            DrawImage(sourceImage, point.X, point.Y)
        End Sub

        ''' <summary>Drawn at the image's pixel size, whatever its resolution.</summary>
        Public Sub DrawImage(sourceImage As Image, x As Single, y As Single)
            g.DrawImage(sourceImage.Bitmap, New Gdi.RectangleF(x, y, sourceImage.Width, sourceImage.Height))
            g.Flush(Gdi2D.FlushIntention.Sync)
        End Sub

        ''' <summary>The whole image into the rectangle, through the attributes' colour matrix.</summary>
        Public Sub DrawImage(sourceImage As Image, rect As Rectangle, srcUnit As GraphicsUnit, imageAttributes As ImageAttributes)
            ' srcUnit is ignored here and the source rectangle is always taken in pixels, whereas
            ' Aspose.Imaging reads the source rectangle in the unit given.
            g.DrawImage(sourceImage.Bitmap, rect.ToGdi(), 0, 0, sourceImage.Width, sourceImage.Height, Gdi.GraphicsUnit.Pixel, imageAttributes.Native)
            g.Flush(Gdi2D.FlushIntention.Sync)
        End Sub
    End Class

    Partial Public MustInherit Class Shape
        Friend MustOverride Sub AddTo(path As Gdi2D.GraphicsPath)
    End Class
End Namespace

Namespace Global.Aspose.Imaging.Shapes
    Partial Public Class EllipseShape
        Inherits Shape
        Private ReadOnly bounds As RectangleF
        Public Sub New(rectangle As RectangleF)
            bounds = rectangle
        End Sub
        Friend Overrides Sub AddTo(path As Gdi2D.GraphicsPath)
            path.AddEllipse(bounds.ToGdi())
        End Sub
    End Class

    Partial Public Class RectangleShape
        Inherits Shape
        Private ReadOnly bounds As RectangleF
        Public Sub New(rectangle As RectangleF)
            bounds = rectangle
        End Sub
        Friend Overrides Sub AddTo(path As Gdi2D.GraphicsPath)
            path.AddRectangle(bounds.ToGdi())
        End Sub
    End Class

    ''' <summary>The part of the ellipse in the rectangle from startAngle through sweepAngle degrees, clockwise.</summary>
    Partial Public Class ArcShape
        Inherits Shape
        Private ReadOnly bounds As RectangleF, startAngle As Single, sweepAngle As Single
        Public Sub New(rectangle As RectangleF, startAngle As Single, sweepAngle As Single)
            bounds = rectangle : Me.startAngle = startAngle : Me.sweepAngle = sweepAngle
        End Sub
        Friend Overrides Sub AddTo(path As Gdi2D.GraphicsPath)
            path.AddArc(bounds.ToGdi(), startAngle, sweepAngle)
        End Sub
    End Class

    ''' <summary>The outlines of the text's letters, laid out in the rectangle.</summary>
    Partial Public Class TextShape
        Inherits Shape
        Private ReadOnly text As String, bounds As RectangleF, font As Font
        Public Sub New(text As String, rectangle As RectangleF, font As Font, stringFormat As StringFormat)
            Me.text = text : bounds = rectangle : Me.font = font
        End Sub
        Friend Overrides Sub AddTo(path As Gdi2D.GraphicsPath)
            ' A family the machine lacks falls back to its default face, as System.Drawing.Font does.
            Using f As New Gdi.Font(font.FamilyName, font.Size, CType(font.Style, Gdi.FontStyle), Gdi.GraphicsUnit.Point)
                ' The stringFormat given to the constructor is ignored here and GenericDefault
                ' always lays out the text, whereas Aspose.Imaging applies the given format's
                ' alignment and flags.
                path.AddString(text, f.FontFamily, f.Style, font.Size * 96.0F / 72.0F, bounds.ToGdi(), Gdi.StringFormat.GenericDefault)
            End Using
        End Sub
    End Class
End Namespace

Namespace Global.Aspose.Imaging.Brushes
    Partial Public Class SolidBrush
        Inherits Brush
        Public Sub New(color As Color)
            Me.Color = color
        End Sub
        Public Property Color As Color
        Friend Overrides Function ToGdi() As Gdi.Brush
            Return New Gdi.SolidBrush(Color.ToGdi())
        End Function
    End Class
End Namespace

Namespace Global.Aspose.Imaging.Sources
    Partial Public MustInherit Class Source
    End Class

    Partial Public Class StreamSource
        Inherits Source
        Public Sub New(stream As Stream)
            Me.Stream = stream
        End Sub
        Public ReadOnly Property Stream As Stream
    End Class

    Partial Public Class FileCreateSource
        Inherits Source
        Public Sub New(filePath As String, isTemporal As Boolean)
            Me.FilePath = filePath : Me.IsTemporal = isTemporal
        End Sub
        Public ReadOnly Property FilePath As String
        Public ReadOnly Property IsTemporal As Boolean
    End Class
End Namespace

Namespace Global.Aspose.Imaging.ImageOptions
    Partial Public Class PngOptions
        Inherits ImageOptionsBase
        Public Property ColorType As FileFormats.Png.PngColorType = FileFormats.Png.PngColorType.TruecolorWithAlpha
        ''' <summary>
        ''' BitDepth is never read here, and Convert writes 8 bits a channel whatever it is set to;
        ''' Aspose.Imaging saves the PNG at the bit depth given.
        ''' </summary>
        Public Property BitDepth As Byte = 8

        Friend Overrides ReadOnly Property GdiFormat As GdiImaging.ImageFormat
            Get
                Return GdiImaging.ImageFormat.Png
            End Get
        End Property

        Friend Overrides Function Prepare(pixels As Gdi.Bitmap) As Gdi.Bitmap
            ' IndexedColor gets no palette here and is saved as 24-bit truecolour with no alpha,
            ' while Aspose.Imaging writes an indexed PNG for that colour type.
            Return FileFormats.Png.PngImage.Convert(pixels, ColorType)
        End Function
    End Class

    Partial Public Class BmpOptions
        Inherits ImageOptionsBase
        Public Property BitsPerPixel As Integer = 24
        Public Property Compression As FileFormats.Bmp.BitmapCompression
        Public Property ResolutionSettings As New ResolutionSetting()

        Friend Overrides ReadOnly Property GdiFormat As GdiImaging.ImageFormat
            Get
                Return GdiImaging.ImageFormat.Bmp
            End Get
        End Property

        Friend Overrides Function Prepare(pixels As Gdi.Bitmap) As Gdi.Bitmap
            ' Only 24 or 32 bits a pixel come out here, since any BitsPerPixel under 32 becomes
            ' 24, and Compression is never read; Aspose.Imaging writes the bit depth and
            ' compression that the options ask for.
            Dim b As Gdi.Bitmap = pixels.Clone(New Gdi.Rectangle(0, 0, pixels.Width, pixels.Height),
                If(BitsPerPixel >= 32, GdiImaging.PixelFormat.Format32bppArgb, GdiImaging.PixelFormat.Format24bppRgb))
            b.SetResolution(ResolutionSettings.HorizontalResolution, ResolutionSettings.VerticalResolution)
            Return b
        End Function
    End Class
End Namespace

Namespace Global.Aspose.Imaging
    Partial Public Class ResolutionSetting
        Public Property HorizontalResolution As Double = 96
        Public Property VerticalResolution As Double = 96
    End Class
End Namespace

Namespace Global.Aspose.Imaging.FileFormats.Bmp
    Public Enum BitmapCompression
        Rgb = 0
        Rle8 = 1
        Rle4 = 2
        Bitfields = 3
    End Enum
End Namespace

Namespace Global.Aspose.Imaging.FileFormats.Png
    Public Enum PngColorType
        Grayscale = 0
        Truecolor = 2
        IndexedColor = 3
        GrayscaleWithAlpha = 4
        TruecolorWithAlpha = 6
    End Enum

    ''' <summary>A transparent canvas saved as PNG.</summary>
    Partial Public Class PngImage
        Inherits RasterImage

        Public Sub New(width As Integer, height As Integer)
            MyBase.New(width, height)
        End Sub

        Public Sub New(width As Integer, height As Integer, colorType As PngColorType)
            MyBase.New(width, height)
            Options = New ImageOptions.PngOptions With {.ColorType = colorType}
        End Sub

        ''' <summary>A copy of the pixels as the colour type keeps them: greyed, without alpha, or both.</summary>
        Friend Shared Function Convert(pixels As Gdi.Bitmap, colorType As PngColorType) As Gdi.Bitmap
            Dim grey As Boolean = colorType = PngColorType.Grayscale OrElse colorType = PngColorType.GrayscaleWithAlpha
            Dim alpha As Boolean = colorType = PngColorType.GrayscaleWithAlpha OrElse colorType = PngColorType.TruecolorWithAlpha
            Dim b As Gdi.Bitmap = pixels.Clone(New Gdi.Rectangle(0, 0, pixels.Width, pixels.Height),
                If(alpha, GdiImaging.PixelFormat.Format32bppArgb, GdiImaging.PixelFormat.Format24bppRgb))
            If grey Then
                For y As Integer = 0 To b.Height - 1
                    For x As Integer = 0 To b.Width - 1
                        Dim c As Gdi.Color = b.GetPixel(x, y)
                        Dim l As Integer = CInt(0.299 * c.R + 0.587 * c.G + 0.114 * c.B)
                        b.SetPixel(x, y, Gdi.Color.FromArgb(c.A, l, l, l))
                    Next
                Next
            End If
            Return b
        End Function
    End Class
End Namespace

Namespace Global.Aspose.Imaging.ImageFilters.FilterOptions
    Partial Public MustInherit Class FilterOptionsBase
    End Class

    Partial Public Class MedianFilterOptions
        Inherits FilterOptionsBase
        Public Sub New(size As Integer)
            Me.Size = size
        End Sub
        Public Property Size As Integer
    End Class

    Partial Public Class BilateralSmoothingFilterOptions
        Inherits FilterOptionsBase
        Public Sub New(size As Integer)
            Me.Size = size
        End Sub
        Public Property Size As Integer
    End Class

    Partial Public Class GaussianBlurFilterOptions
        Inherits FilterOptionsBase
        Public Sub New(radius As Integer, sigma As Double)
            Me.Radius = radius : Me.Sigma = sigma
        End Sub
        Public Property Radius As Integer
        Public Property Sigma As Double
    End Class

    Partial Public Class GaussWienerFilterOptions
        Inherits FilterOptionsBase
        Public Sub New(radius As Integer, smooth As Double)
            Me.Radius = radius : Me.Smooth = smooth
        End Sub
        Public Property Radius As Integer
        Public Property Smooth As Double
    End Class

    Partial Public Class MotionWienerFilterOptions
        Inherits FilterOptionsBase
        Public Sub New(length As Integer, smooth As Double, angle As Double)
            Me.Length = length : Me.Smooth = smooth : Me.Angle = angle
        End Sub
        Public Property Length As Integer
        Public Property Smooth As Double
        Public Property Angle As Double
    End Class

    Partial Public Class SharpenFilterOptions
        Inherits FilterOptionsBase
        Public Sub New(size As Integer, sigma As Double)
            Me.Size = size : Me.Sigma = sigma
        End Sub
        Public Property Size As Integer
        Public Property Sigma As Double
    End Class
End Namespace
