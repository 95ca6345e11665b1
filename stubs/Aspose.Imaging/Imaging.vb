' Stand-in for Aspose.Imaging (a paid library that can't be had): only the types and members the parts call.
Namespace Global.Aspose.Imaging
    Public Class License
        Public Sub SetLicense(licenseName As String)
            Throw New NotImplementedException()
        End Sub
    End Class

    Partial Public Class Image
        Implements IDisposable
        Public Shared Function Load(filePath As String) As Image
            Throw New NotImplementedException()
        End Function
        Public Shared Function Create(options As ImageOptionsBase, width As Integer, height As Integer) As Image
            Throw New NotImplementedException()
        End Function
        Public ReadOnly Property Width As Integer
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public ReadOnly Property Height As Integer
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Sub Save(filePath As String)
            Throw New NotImplementedException()
        End Sub
        Public Sub Save(filePath As String, options As ImageOptionsBase)
            Throw New NotImplementedException()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Partial Public Class RasterImage
        Inherits Image
    End Class

    Partial Public Class ImageOptionsBase
        Public Property Source As Sources.Source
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
    End Structure

    <Flags>
    Public Enum FontStyle
        Regular = 0
        Bold = 1
        Italic = 2
        Underline = 4
        Strikeout = 8
    End Enum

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

    Partial Public Class Figure
        Public ReadOnly Property Shapes As New List(Of Shape)
        Public Property IsClosed As Boolean
        Public Sub AddShape(shape As Shape)
            Shapes.Add(shape)
        End Sub
    End Class

    Partial Public Class GraphicsPath
        Public ReadOnly Property Figures As New List(Of Figure)
        Public Sub AddFigure(figure As Figure)
            Figures.Add(figure)
        End Sub
    End Class

    Partial Public Class Region
        Public Sub New(path As GraphicsPath)
            Me.Path = path
        End Sub
        Public ReadOnly Property Path As GraphicsPath
    End Class

    Partial Public Class Brush
    End Class

    Partial Public Class Graphics
        Public Sub New(sourceImage As Image)
            Throw New NotImplementedException()
        End Sub
        Public Property Clip As Region
        Public Sub Clear(color As Color)
            Throw New NotImplementedException()
        End Sub
        Public Sub FillPath(brush As Brush, path As GraphicsPath)
            Throw New NotImplementedException()
        End Sub
        Public Sub DrawImage(sourceImage As Image, point As Point)
            Throw New NotImplementedException()
        End Sub
        Public Sub DrawImage(sourceImage As Image, x As Single, y As Single)
            Throw New NotImplementedException()
        End Sub
    End Class

    Partial Public MustInherit Class Shape
    End Class
End Namespace

Namespace Global.Aspose.Imaging.Shapes
    Partial Public Class EllipseShape
        Inherits Shape
        Public Sub New(rectangle As RectangleF)
            Me.Rectangle = rectangle
        End Sub
        Public ReadOnly Property Rectangle As RectangleF
    End Class

    Partial Public Class RectangleShape
        Inherits Shape
        Public Sub New(rectangle As RectangleF)
            Me.Rectangle = rectangle
        End Sub
        Public ReadOnly Property Rectangle As RectangleF
    End Class

    Partial Public Class ArcShape
        Inherits Shape
        Public Sub New(rectangle As RectangleF, startAngle As Single, sweepAngle As Single)
            Me.Rectangle = rectangle : Me.StartAngle = startAngle : Me.SweepAngle = sweepAngle
        End Sub
        Public ReadOnly Property Rectangle As RectangleF
        Public ReadOnly Property StartAngle As Single
        Public ReadOnly Property SweepAngle As Single
    End Class

    Partial Public Class TextShape
        Inherits Shape
        Public Sub New(text As String, rectangle As RectangleF, font As Font, stringFormat As StringFormat)
            Me.Text = text : Me.Rectangle = rectangle : Me.Font = font : Me.StringFormat = stringFormat
        End Sub
        Public ReadOnly Property Text As String
        Public ReadOnly Property Rectangle As RectangleF
        Public ReadOnly Property Font As Font
        Public ReadOnly Property StringFormat As StringFormat
    End Class
End Namespace

Namespace Global.Aspose.Imaging.Brushes
    Partial Public Class SolidBrush
        Inherits Brush
        Public Sub New(color As Color)
            Me.Color = color
        End Sub
        Public Property Color As Color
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
End Namespace

Namespace Global.Aspose.Imaging.ImageOptions
    Partial Public Class PngOptions
        Inherits ImageOptionsBase
        Public Property ColorType As FileFormats.Png.PngColorType
    End Class
End Namespace

Namespace Global.Aspose.Imaging.FileFormats.Png
    Public Enum PngColorType
        Grayscale = 0
        Truecolor = 2
        IndexedColor = 3
        GrayscaleWithAlpha = 4
        TruecolorWithAlpha = 6
    End Enum

    Partial Public Class PngImage
        Inherits RasterImage
        Public Sub New(width As Integer, height As Integer, colorType As PngColorType)
            Throw New NotImplementedException()
        End Sub
    End Class
End Namespace
