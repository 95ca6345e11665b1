' Stand-in for Aspose.Pdf (a paid library that can't be had): only the members the parts call; it hands on to PDFsharp, PdfPig and poppler-utils' pdftoppm.
Namespace Global.Aspose.Pdf
    Public Class License
        Public Sub SetLicense(licenseName As String)
            Throw New InvalidOperationException("No licence for Aspose.Pdf: the stand-in runs only as a trial.")
        End Sub
    End Class

    Public Enum SaveFormat
        Pdf
    End Enum

    Public Enum Rotation
        None
        on90
        on180
        on270
    End Enum

    Public Enum ColorType
        Rgb
        Grayscale
        BlackAndWhite
        Undefined
    End Enum

    Partial Public Class Document
        Implements IDisposable
        Public Sub New()
            Throw New NotImplementedException()
        End Sub
        Public Sub New(filename As String)
            Throw New NotImplementedException()
        End Sub
        Public Sub New(input As Stream)
            Throw New NotImplementedException()
        End Sub
        Public ReadOnly Property Pages As PageCollection
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public ReadOnly Property FileName As String
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public ReadOnly Property EmbeddedFiles As EmbeddedFileCollection
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public ReadOnly Property Outlines As OutlineCollection
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public ReadOnly Property Form As Forms.Form
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Property OpenAction As Object
        Public Sub Decrypt()
            Throw New NotImplementedException()
        End Sub
        Public Sub Save(outputFileName As String)
            Throw New NotImplementedException()
        End Sub
        Public Sub Save(outputFileName As String, format As SaveFormat)
            Throw New NotImplementedException()
        End Sub
        Public Sub Save(output As Stream)
            Throw New NotImplementedException()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Partial Public Class PageCollection
        Implements IEnumerable
        Public ReadOnly Property Count As Integer
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As Page
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Function Add() As Page
            Throw New NotImplementedException()
        End Function
        Public Function Add(entity As Page) As Page
            Throw New NotImplementedException()
        End Function
        Public Sub Add(pages As PageCollection)
            Throw New NotImplementedException()
        End Sub
        Public Function Insert(pageNumber As Integer, entity As Page) As Page
            Throw New NotImplementedException()
        End Function
        Public Sub Insert(pageNumber As Integer, pages As PageCollection)
            Throw New NotImplementedException()
        End Sub
        Public Sub Delete(index As Integer)
            Throw New NotImplementedException()
        End Sub
        Public Sub Remove(entity As Page)
            Throw New NotImplementedException()
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Throw New NotImplementedException()
        End Function
    End Class

    Partial Public Class Page
        Public ReadOnly Property PageInfo As PageInfo
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Property CropBox As Rectangle
            Get
                Throw New NotImplementedException()
            End Get
            Set(value As Rectangle)
                Throw New NotImplementedException()
            End Set
        End Property
        Public Property MediaBox As Rectangle
            Get
                Throw New NotImplementedException()
            End Get
            Set(value As Rectangle)
                Throw New NotImplementedException()
            End Set
        End Property
        Public Property Rect As Rectangle
            Get
                Throw New NotImplementedException()
            End Get
            Set(value As Rectangle)
                Throw New NotImplementedException()
            End Set
        End Property
        Public Property Rotate As Rotation
            Get
                Throw New NotImplementedException()
            End Get
            Set(value As Rotation)
                Throw New NotImplementedException()
            End Set
        End Property
        Public ReadOnly Property ColorType As ColorType
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public ReadOnly Property Annotations As Annotations.AnnotationCollection
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public ReadOnly Property Contents As OperatorCollection
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public ReadOnly Property Paragraphs As Paragraphs
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Sub SetPageSize(width As Double, height As Double)
            Throw New NotImplementedException()
        End Sub
        Public Sub AddStamp(stamp As Stamp)
            Throw New NotImplementedException()
        End Sub
        Public Function IsBlank(fillThresholdFactor As Double) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Sub Accept(visitor As ImagePlacementAbsorber)
            Throw New NotImplementedException()
        End Sub
        Public Sub Accept(visitor As Text.TextFragmentAbsorber)
            Throw New NotImplementedException()
        End Sub
        Public Sub Accept(visitor As Text.ParagraphAbsorber)
            Throw New NotImplementedException()
        End Sub
        Public Sub Accept(visitor As Text.TableAbsorber)
            Throw New NotImplementedException()
        End Sub
    End Class

    Partial Public Class PageInfo
        Public Property Width As Double
        Public Property Height As Double
    End Class

    Partial Public Class Rectangle
        Public Sub New(llx As Double, lly As Double, urx As Double, ury As Double)
            Me.LLX = llx : Me.LLY = lly : Me.URX = urx : Me.URY = ury
        End Sub
        Public Sub New(llx As Double, lly As Double, urx As Double, ury As Double, normalizeCoordinates As Boolean)
            Me.New(If(normalizeCoordinates, Math.Min(llx, urx), llx), If(normalizeCoordinates, Math.Min(lly, ury), lly),
                   If(normalizeCoordinates, Math.Max(llx, urx), urx), If(normalizeCoordinates, Math.Max(lly, ury), ury))
        End Sub
        Public Property LLX As Double
        Public Property LLY As Double
        Public Property URX As Double
        Public Property URY As Double
        Public ReadOnly Property Width As Double
            Get
                Return URX - LLX
            End Get
        End Property
        Public ReadOnly Property Height As Double
            Get
                Return URY - LLY
            End Get
        End Property
        Public Function Clone() As Object
            Return New Rectangle(LLX, LLY, URX, URY)
        End Function
    End Class

    Partial Public Class Color
        Public Property A As Byte = 255
        Public Property R As Byte
        Public Property G As Byte
        Public Property B As Byte
        Public Shared Function FromRgb(color As System.Drawing.Color) As Color
            Return New Color With {.A = color.A, .R = color.R, .G = color.G, .B = color.B}
        End Function
        Public Shared ReadOnly Property Black As Color
            Get
                Return FromRgb(System.Drawing.Color.Black)
            End Get
        End Property
        Public Shared ReadOnly Property Red As Color
            Get
                Return FromRgb(System.Drawing.Color.Red)
            End Get
        End Property
    End Class

    Partial Public MustInherit Class Stamp
        Public Property XIndent As Double
        Public Property YIndent As Double
        Public Property Width As Double
        Public Property Height As Double
        Public Property Background As Boolean
        Public Property Opacity As Double = 1
        Public Property RotateAngle As Double
    End Class

    Partial Public Class ImageStamp
        Inherits Stamp
        Public Sub New(imageFile As String)
            Throw New NotImplementedException()
        End Sub
    End Class

    Partial Public Class TextStamp
        Inherits Stamp
        Public Sub New(value As String)
            Throw New NotImplementedException()
        End Sub
        Public Sub New(value As String, textState As Text.TextState)
            Throw New NotImplementedException()
        End Sub
        Public ReadOnly Property TextState As Text.TextState
            Get
                Throw New NotImplementedException()
            End Get
        End Property
    End Class

    Partial Public Class Image
        Public Property ImageStream As Stream
    End Class

    Partial Public Class XImage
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
    End Class

    Partial Public Class ImagePlacementAbsorber
        Public ReadOnly Property ImagePlacements As ImagePlacementCollection
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Sub Visit(page As Page)
            Throw New NotImplementedException()
        End Sub
        Public Sub Visit(pdf As Document)
            Throw New NotImplementedException()
        End Sub
    End Class

    Partial Public Class ImagePlacementCollection
        Implements IEnumerable
        Public ReadOnly Property Count As Integer
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As ImagePlacement
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Throw New NotImplementedException()
        End Function
    End Class

    Partial Public Class ImagePlacement
        Public ReadOnly Property Image As XImage
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public ReadOnly Property Rectangle As Rectangle
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Sub Save(output As Stream)
            Throw New NotImplementedException()
        End Sub
        Public Sub Save(output As Stream, format As System.Drawing.Imaging.ImageFormat)
            Throw New NotImplementedException()
        End Sub
        Public Sub Hide()
            Throw New NotImplementedException()
        End Sub
    End Class

    Partial Public MustInherit Class [Operator]
    End Class

    Partial Public Class OperatorCollection
        Implements IEnumerable
        Public Sub Add(op As [Operator])
            Throw New NotImplementedException()
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Throw New NotImplementedException()
        End Function
    End Class

    Partial Public Class OutlineCollection
        Public Sub Delete()
            Throw New NotImplementedException()
        End Sub
    End Class

    Partial Public MustInherit Class BaseParagraph
    End Class

    Partial Public Class Paragraphs
        Public Sub Add(paragraph As BaseParagraph)
            Throw New NotImplementedException()
        End Sub
    End Class

    Partial Public Class EmbeddedFileCollection
        Implements IEnumerable
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Throw New NotImplementedException()
        End Function
    End Class

    Partial Public Class FileSpecification
        Public Property Name As String
        Public Property Description As String
        Public Property MIMEType As String
        Public Property Contents As Stream
        Public Property Params As FileParams
    End Class

    Partial Public Class FileParams
        Public Property Size As Integer
    End Class
End Namespace
