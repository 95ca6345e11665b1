' Stand-in for Aspose.Pdf (a paid library that can't be had): annotations and actions of a page, read through PDFsharp.
Namespace Global.Aspose.Pdf.Annotations
    Public Enum AnnotationType
        Text
        Link
        FreeText
        Line
        Square
        Circle
        Polygon
        PolyLine
        Highlight
        Underline
        Squiggly
        StrikeOut
        Stamp
        Caret
        Ink
        Popup
        FileAttachment
        Sound
        Movie
        Widget
        Screen
        PrinterMark
        TrapNet
        Watermark
        ThreeD
        RichMedia
        Redaction
        Unknown
    End Enum

    Public Interface IAppointment
    End Interface

    Partial Public MustInherit Class PdfAction
    End Class

    Partial Public Class GoToURIAction
        Inherits PdfAction
        Public Property URI As String
    End Class

    Partial Public Class JavascriptAction
        Inherits PdfAction
        Public Sub New(javaScript As String)
            Me.Script = javaScript
        End Sub
        Public Property Script As String
        Friend Function ToPdf(pdf As PdfSharp.Pdf.PdfDocument) As PdfSharp.Pdf.PdfDictionary
            Dim action As New PdfSharp.Pdf.PdfDictionary(pdf)
            action.Elements.SetName("/S", "/JavaScript")
            action.Elements.SetString("/JS", Script)
            Return action
        End Function
    End Class

    Partial Public Class MediaClipData
        Public Property Data As FileSpecification
    End Class

    Partial Public Class MediaRendition
        Public Property MediaClip As MediaClipData
    End Class

    Partial Public Class RenditionAction
        Inherits PdfAction
        Public Property Rendition As MediaRendition
    End Class

    Partial Public Class Annotation
        Public Property Name As String
        Public Property Contents As String
        Public Property Rect As Rectangle
        Public Overridable ReadOnly Property AnnotationType As AnnotationType
            Get
                Return AnnotationType.Unknown
            End Get
        End Property
        Public Sub Flatten()
            Throw New NotImplementedException()
        End Sub
    End Class

    Partial Public Class LinkAnnotation
        Inherits Annotation
        Public Property Action As PdfAction
        Public Property Destination As IAppointment
    End Class

    Partial Public Class ScreenAnnotation
        Inherits Annotation
        Public Property Action As PdfAction
    End Class

    Partial Public Class RichMediaAnnotation
        Inherits Annotation
        Public Property Content As Stream
    End Class

    Partial Public Class WatermarkAnnotation
        Inherits Annotation
    End Class

    Partial Public Class AnnotationCollection
        Implements IEnumerable
        Public ReadOnly Property Count As Integer
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As Annotation
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Sub Delete(index As Integer)
            Throw New NotImplementedException()
        End Sub
        Public Sub Delete(annotation As Annotation)
            Throw New NotImplementedException()
        End Sub
        Public Sub Delete()
            Throw New NotImplementedException()
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Throw New NotImplementedException()
        End Function
    End Class

    Partial Public Class Dash
        Public Sub New([on] As Integer, off As Integer)
            Me.On = [on] : Me.Off = off
        End Sub
        Public Property [On] As Integer
        Public Property Off As Integer
    End Class

    Partial Public Class Border
        Public Sub New(parent As Object)
        End Sub
        Public Property Width As Integer
        Public Property Dash As Dash
    End Class
End Namespace
