' Stand-in for Aspose.Pdf (a paid library that can't be had): annotations and actions of a page, read and changed through PDFsharp.
Imports PdfSharp.Pdf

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

    ''' <summary>An explicit or named destination (/Dest) of a link.</summary>
    Friend Class Destination
        Implements IAppointment
    End Class

    Partial Public MustInherit Class PdfAction
        ''' <summary>The action of an /A dictionary, or Nothing.</summary>
        Friend Shared Function Read(action As PdfDictionary) As PdfAction
            If action Is Nothing Then Return Nothing
            Select Case action.Elements.GetName("/S")
                Case "/URI"
                    Return New GoToURIAction With {.URI = action.Elements.GetString("/URI")}
                Case "/JavaScript"
                    Return New JavascriptAction(action.Elements.GetString("/JS"))
                Case "/Rendition"
                    Dim rendition As PdfDictionary = TryCast(action.Elements.GetObject("/R"), PdfDictionary)
                    Dim clip As PdfDictionary = If(rendition Is Nothing, Nothing, TryCast(rendition.Elements.GetObject("/C"), PdfDictionary))
                    Dim data As PdfDictionary = If(clip Is Nothing, Nothing, TryCast(clip.Elements.GetObject("/D"), PdfDictionary))
                    Dim spec As FileSpecification = If(data Is Nothing, Nothing, FileSpecification.Read(data))
                    If spec IsNot Nothing AndAlso clip.Elements.ContainsKey("/CT") Then spec.MIMEType = clip.Elements.GetString("/CT")
                    Return New RenditionAction With {.Rendition = New MediaRendition With {.MediaClip = New MediaClipData With {.Data = spec}}}
                Case Else
                    ' Any other /S, such as GoTo, Launch or Named, gives a bare OtherAction with
                    ' no data in this stub. Aspose.Pdf instead reads those into their own action
                    ' classes.
                    Return New OtherAction()
            End Select
        End Function
    End Class

    Friend Class OtherAction
        Inherits PdfAction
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
        Friend Function ToPdf(pdf As PdfDocument) As PdfDictionary
            Dim action As New PdfDictionary(pdf)
            action.Elements.SetName("/S", "/JavaScript")
            action.Elements("/JS") = New PdfString(Script, PdfStringEncoding.Unicode)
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

    ''' <summary>An annotation of a page, read from its dictionary in /Annots.</summary>
    Partial Public Class Annotation
        Friend Page As Page
        Friend Dict As PdfDictionary
        Private _type As AnnotationType = AnnotationType.Unknown

        Friend Shared Function Read(page As Page, dict As PdfDictionary) As Annotation
            Dim subtype As String = dict.Elements.GetName("/Subtype").TrimStart("/"c)
            Dim result As Annotation
            Select Case subtype
                Case "Link"
                    ' A /Dest gives an empty Destination here that keeps neither its page nor its
                    ' position or name. Aspose.Pdf instead reads it into an explicit or named
                    ' destination.
                    result = New LinkAnnotation With {.Action = PdfAction.Read(TryCast(dict.Elements.GetObject("/A"), PdfDictionary)),
                        .Destination = If(dict.Elements.ContainsKey("/Dest"), New Destination(), Nothing)}
                Case "Screen"
                    result = New ScreenAnnotation With {.Action = PdfAction.Read(TryCast(dict.Elements.GetObject("/A"), PdfDictionary))}
                Case "RichMedia"
                    Dim media As New RichMediaAnnotation()
                    Dim content As PdfDictionary = TryCast(dict.Elements.GetObject("/RichMediaContent"), PdfDictionary)
                    Dim assets As PdfDictionary = If(content Is Nothing, Nothing, TryCast(content.Elements.GetObject("/Assets"), PdfDictionary))
                    Dim names As PdfArray = If(assets Is Nothing, Nothing, TryCast(assets.Elements.GetObject("/Names"), PdfArray))
                    If names IsNot Nothing AndAlso names.Elements.Count >= 2 Then
                        Dim spec As FileSpecification = FileSpecification.Read(TryCast(names.Elements.GetObject(1), PdfDictionary))
                        If spec IsNot Nothing Then media.Content = spec.Contents : media.Name = spec.Name
                    End If
                    result = media
                Case "Watermark"
                    result = New WatermarkAnnotation()
                Case Else
                    result = New Annotation()
            End Select
            result.Page = page
            result.Dict = dict
            If subtype = "3D" Then
                result._type = AnnotationType.ThreeD
            ElseIf Not [Enum].TryParse(subtype, True, result._type) Then
                result._type = AnnotationType.Unknown
            End If
            If dict.Elements.ContainsKey("/NM") Then result.Name = dict.Elements.GetString("/NM")
            result.Contents = dict.Elements.GetString("/Contents")
            Dim r As PdfRectangle = dict.Elements.GetRectangle("/Rect")
            result.Rect = New Rectangle(Math.Min(r.X1, r.X2), Math.Min(r.Y1, r.Y2), Math.Max(r.X1, r.X2), Math.Max(r.Y1, r.Y2))
            Return result
        End Function

        Public Property Name As String
        Public Property Contents As String
        Public Property Rect As Rectangle
        Public ReadOnly Property AnnotationType As AnnotationType
            Get
                Return _type
            End Get
        End Property

        ''' <summary>Draws the annotation's normal appearance into the page's content and removes the annotation.</summary>
        Public Sub Flatten()
            Dim pp As PdfPage = Page.Live()
            Dim ap As PdfDictionary = TryCast(Dict.Elements.GetObject("/AP"), PdfDictionary)
            Dim normal As PdfDictionary = If(ap Is Nothing, Nothing, TryCast(ap.Elements.GetObject("/N"), PdfDictionary))
            If normal IsNot Nothing AndAlso normal.Stream Is Nothing AndAlso Dict.Elements.ContainsKey("/AS") Then
                normal = TryCast(normal.Elements.GetObject(Dict.Elements.GetName("/AS")), PdfDictionary)
            End If
            If normal IsNot Nothing AndAlso normal.Stream IsNot Nothing AndAlso normal.Reference IsNot Nothing Then
                Dim resources As PdfDictionary = pp.Elements.GetDictionary("/Resources")
                If resources Is Nothing Then
                    resources = New PdfDictionary(Page.Doc.Pdf)
                    pp.Elements("/Resources") = resources
                End If
                Dim xobjects As PdfDictionary = TryCast(resources.Elements.GetObject("/XObject"), PdfDictionary)
                If xobjects Is Nothing Then
                    xobjects = New PdfDictionary(Page.Doc.Pdf)
                    resources.Elements("/XObject") = xobjects
                End If
                Dim key As String = "/Flat" & Guid.NewGuid().ToString("N").Substring(0, 8)
                xobjects.Elements(key) = normal.Reference
                Dim bbox As PdfRectangle = normal.Elements.GetRectangle("/BBox")
                Dim sx As Double = If(bbox.Width <> 0, Rect.Width / bbox.Width, 1), sy As Double = If(bbox.Height <> 0, Rect.Height / bbox.Height, 1)
                Dim inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
                Dim ops As String = String.Format(inv, "q {0} 0 0 {1} {2} {3} cm {4} Do Q", sx, sy, Rect.LLX - bbox.X1 * sx, Rect.LLY - bbox.Y1 * sy, key)
                Dim content As PdfSharp.Pdf.Advanced.PdfContent = pp.Contents.AppendContent()
                content.CreateStream(System.Text.Encoding.ASCII.GetBytes(ops))
            End If
            Page.Annotations.Delete(Me)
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

    ''' <summary>The annotations of a page, counted from 1.</summary>
    Partial Public Class AnnotationCollection
        Implements IEnumerable
        Private ReadOnly _page As Page
        Friend Sub New(page As Page)
            _page = page
        End Sub
        Private Function Annots() As PdfArray
            Return TryCast(_page.PdfPage.Elements.GetObject("/Annots"), PdfArray)
        End Function
        Private Function List() As List(Of Annotation)
            Dim result As New List(Of Annotation)
            Dim a As PdfArray = Annots()
            If a IsNot Nothing Then
                For i As Integer = 0 To a.Elements.Count - 1
                    Dim d As PdfDictionary = TryCast(a.Elements.GetObject(i), PdfDictionary)
                    If d IsNot Nothing Then result.Add(Annotation.Read(_page, d))
                Next
            End If
            Return result
        End Function
        Public ReadOnly Property Count As Integer
            Get
                Return List().Count
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As Annotation
            Get
                Return List()(index - 1)
            End Get
        End Property
        Public Sub Delete(index As Integer)
            Delete(Item(index))
        End Sub
        Public Sub Delete(annotation As Annotation)
            _page.Live()
            Dim a As PdfArray = Annots()
            For i As Integer = a.Elements.Count - 1 To 0 Step -1
                If a.Elements.GetObject(i) Is annotation.Dict Then a.Elements.RemoveAt(i)
            Next
        End Sub
        Public Sub Delete()
            _page.Live().Elements.Remove("/Annots")
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List().GetEnumerator()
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
        ''' <summary>
        ''' The parent is ignored, and Width and Dash are never written to any dictionary, so a
        ''' Border made here changes nothing in the PDF. In Aspose.Pdf, a Border made for an
        ''' annotation sets that annotation's border.
        ''' </summary>
        Public Sub New(parent As Object)
        End Sub
        Public Property Width As Integer
        Public Property Dash As Dash
    End Class
End Namespace
