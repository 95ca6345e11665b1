' Stand-in for Aspose.Pdf (a paid library that can't be had): only the members the parts call; it hands on to PDFsharp, PdfPig and poppler-utils' pdftoppm.
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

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
        Private _pdf As PdfDocument
        Private _bytes As Byte()      ' the document's bytes while it is unchanged since they were made
        Private _import As PdfDocument
        Private _pageObjects As New Dictionary(Of PdfPage, Page)
        Private _pages As PageCollection
        Private _fileName As String
        Private _form As Forms.Form
        Friend ReadOnly TextEdits As New List(Of Text.TextFragment)   ' fragments read from the pages, drawn again if changed

        Public Sub New()
            _pdf = New PdfDocument()
        End Sub
        Public Sub New(filename As String)
            _fileName = filename
            Load(File.ReadAllBytes(filename))
        End Sub
        Public Sub New(input As Stream)
            Dim ms As New MemoryStream()
            input.CopyTo(ms)
            Load(ms.ToArray())
        End Sub
        Private Sub Load(bytes As Byte())
            Try
                _pdf = PdfReader.Open(New MemoryStream(bytes), PdfDocumentOpenMode.Modify)
                _bytes = bytes
            Catch ex As PdfReaderException When ex.Message.Contains("owner password")
                ' PDFsharp changes a document locked by an owner password only through a copy of its pages.
                Dim locked As PdfDocument = PdfReader.Open(New MemoryStream(bytes), PdfDocumentOpenMode.Import)
                _pdf = New PdfDocument()
                For i As Integer = 0 To locked.PageCount - 1
                    _pdf.AddPage(locked.Pages(i))
                Next
            End Try
        End Sub

        ''' <summary>The document for reading.</summary>
        Friend ReadOnly Property Pdf As PdfDocument
            Get
                Return _pdf
            End Get
        End Property

        ''' <summary>The document, ready for a change.</summary>
        Friend Function Live() As PdfDocument
            _bytes = Nothing
            _import = Nothing
            Return _pdf
        End Function

        ''' <summary>The document as PDF bytes, as it stands now. PDFsharp saves a document only once, so the
        ''' saved bytes are opened again and the Page objects handed out are moved onto the reopened pages.</summary>
        Friend Function Snapshot() As Byte()
            For Each fragment As Text.TextFragment In TextEdits.ToArray()
                fragment.Apply()
            Next
            If _bytes Is Nothing Then
                Dim order As New List(Of PdfPage)
                For i As Integer = 0 To _pdf.PageCount - 1
                    order.Add(_pdf.Pages(i))
                Next
                Dim ms As New MemoryStream()
                _pdf.Save(ms, False)
                _bytes = ms.ToArray()
                _pdf = PdfReader.Open(New MemoryStream(_bytes), PdfDocumentOpenMode.Modify)
                Dim moved As New Dictionary(Of PdfPage, Page)
                For i As Integer = 0 To order.Count - 1
                    Dim p As Page = Nothing
                    If _pageObjects.TryGetValue(order(i), p) Then
                        p.PdfPage = _pdf.Pages(i)
                        moved(p.PdfPage) = p
                    End If
                Next
                _pageObjects = moved
            End If
            Return _bytes
        End Function

        ''' <summary>A copy opened for import, which PDFsharp needs to copy pages into another document.</summary>
        Friend Function ImportSource() As PdfDocument
            If _import Is Nothing Then _import = PdfReader.Open(New MemoryStream(Snapshot()), PdfDocumentOpenMode.Import)
            Return _import
        End Function

        Friend Function PageObject(pp As PdfPage) As Page
            Dim p As Page = Nothing
            If Not _pageObjects.TryGetValue(pp, p) Then
                p = New Page(Me, pp)
                _pageObjects(pp) = p
            End If
            Return p
        End Function

        Friend Sub Forget(pp As PdfPage)
            _pageObjects.Remove(pp)
        End Sub

        Friend Function IndexOf(pp As PdfPage) As Integer
            For i As Integer = 0 To _pdf.PageCount - 1
                If _pdf.Pages(i) Is pp Then Return i
            Next
            Return -1
        End Function

        Public ReadOnly Property Pages As PageCollection
            Get
                If _pages Is Nothing Then _pages = New PageCollection(Me)
                Return _pages
            End Get
        End Property
        Public ReadOnly Property FileName As String
            Get
                Return _fileName
            End Get
        End Property
        Public ReadOnly Property EmbeddedFiles As EmbeddedFileCollection
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public ReadOnly Property Outlines As OutlineCollection
            Get
                Return New OutlineCollection(Me)
            End Get
        End Property
        Public ReadOnly Property Form As Forms.Form
            Get
                If _form Is Nothing Then _form = New Forms.Form(Me)
                Return _form
            End Get
        End Property
        ' A JavascriptAction set here runs when the document opens.
        Public Property OpenAction As Object
            Get
                Return _openAction
            End Get
            Set(value As Object)
                _openAction = value
                Dim catalog As PdfDictionary = Live().Internals.Catalog
                catalog.Elements.Remove("/OpenAction")
                Dim js As Annotations.JavascriptAction = TryCast(value, Annotations.JavascriptAction)
                If js IsNot Nothing Then catalog.Elements("/OpenAction") = js.ToPdf(_pdf)
            End Set
        End Property
        Private _openAction As Object

        ''' <summary>Removes the document's encryption, so that it is saved without it.</summary>
        Public Sub Decrypt()
            If _pdf.SecuritySettings.IsEncrypted Then Live().SecurityHandler.SetEncryptionToNoneAndResetPasswords()
        End Sub
        Public Sub Save(outputFileName As String)
            File.WriteAllBytes(outputFileName, Snapshot())
        End Sub
        Public Sub Save(outputFileName As String, format As SaveFormat)
            Save(outputFileName)
        End Sub
        Public Sub Save(output As Stream)
            Dim b As Byte() = Snapshot()
            output.Write(b, 0, b.Length)
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            _pageObjects.Clear()
            _import = Nothing
            _bytes = Nothing
        End Sub
    End Class

    Partial Public Class PageCollection
        Implements IEnumerable
        Private ReadOnly _doc As Document
        Friend Sub New(doc As Document)
            _doc = doc
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _doc.Pdf.PageCount
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As Page
            Get
                If index < 1 OrElse index > Count Then Throw New IndexOutOfRangeException("Page " & index & " is not in 1.." & Count & ".")
                Return _doc.PageObject(_doc.Pdf.Pages(index - 1))
            End Get
        End Property
        ''' <summary>Adds an empty A4 page at the end.</summary>
        Public Function Add() As Page
            Dim pp As PdfPage = _doc.Live().AddPage()
            pp.MediaBox = New PdfRectangle(New XPoint(0, 0), New XPoint(595, 842))
            Return _doc.PageObject(pp)
        End Function
        Public Function Add(entity As Page) As Page
            Return Insert(Count + 1, entity)
        End Function
        Public Sub Add(pages As PageCollection)
            Insert(Count + 1, pages)
        End Sub
        ''' <summary>Inserts a copy of a page (of this or another document) so that it becomes page pageNumber.</summary>
        Public Function Insert(pageNumber As Integer, entity As Page) As Page
            Dim source As PdfPage = entity.Doc.ImportSource().Pages(entity.Index)
            Return _doc.PageObject(_doc.Live().Pages.Insert(pageNumber - 1, source))
        End Function
        ''' <summary>Inserts copies of all pages of a document, the first becoming page pageNumber.</summary>
        Public Sub Insert(pageNumber As Integer, pages As PageCollection)
            Dim source As PdfDocument = pages._doc.ImportSource()
            Dim target As PdfDocument = _doc.Live()
            For i As Integer = 0 To source.PageCount - 1
                target.Pages.Insert(pageNumber - 1 + i, source.Pages(i))
            Next
        End Sub
        Public Sub Delete(index As Integer)
            If index < 1 OrElse index > Count Then Throw New IndexOutOfRangeException("Page " & index & " is not in 1.." & Count & ".")
            Dim live As PdfDocument = _doc.Live()
            _doc.Forget(live.Pages(index - 1))
            live.Pages.RemoveAt(index - 1)
        End Sub
        Public Sub Remove(entity As Page)
            Delete(entity.Index + 1)
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim list As New List(Of Page)
            For i As Integer = 1 To Count
                list.Add(Item(i))
            Next
            Return list.GetEnumerator()
        End Function
    End Class

    Partial Public Class Page
        Friend ReadOnly Doc As Document
        Friend PdfPage As PdfPage
        Friend Sub New(doc As Document, pp As PdfPage)
            Me.Doc = doc : PdfPage = pp
        End Sub
        ''' <summary>0-based place of the page in its document.</summary>
        Friend ReadOnly Property Index As Integer
            Get
                Return Doc.IndexOf(PdfPage)
            End Get
        End Property
        ''' <summary>The page, ready for a change.</summary>
        Friend Function Live() As PdfPage
            Doc.Live()
            Return PdfPage
        End Function

        Friend Shared Function ToRect(r As PdfRectangle) As Rectangle
            Return New Rectangle(r.X1, r.Y1, r.X2, r.Y2)
        End Function
        Friend Shared Function ToPdfRect(r As Rectangle) As PdfRectangle
            Return New PdfRectangle(New XPoint(r.LLX, r.LLY), New XPoint(r.URX, r.URY))
        End Function

        Public ReadOnly Property PageInfo As PageInfo
            Get
                Return New PageInfo(Me)
            End Get
        End Property
        ''' <summary>The visible part of the page; the media box when the page has no crop box.</summary>
        Public Property CropBox As Rectangle
            Get
                Return ToRect(If(PdfPage.HasCropBox, PdfPage.CropBox, PdfPage.MediaBox))
            End Get
            Set(value As Rectangle)
                Live().CropBox = ToPdfRect(value)
            End Set
        End Property
        Public Property MediaBox As Rectangle
            Get
                Return ToRect(PdfPage.MediaBox)
            End Get
            Set(value As Rectangle)
                Live().MediaBox = ToPdfRect(value)
            End Set
        End Property
        ''' <summary>The page's crop box, turned for a page shown at 90 or 270 degrees.</summary>
        Public Property Rect As Rectangle
            Get
                Dim r As Rectangle = CropBox
                If Rotate = Rotation.on90 OrElse Rotate = Rotation.on270 Then Return New Rectangle(r.LLY, r.LLX, r.URY, r.URX)
                Return r
            End Get
            Set(value As Rectangle)
                Dim pp As PdfPage = Live()
                pp.MediaBox = ToPdfRect(value)
                pp.Elements.Remove("/CropBox")
            End Set
        End Property
        Public Property Rotate As Rotation
            Get
                Return CType(((PdfPage.Rotate Mod 360 + 360) Mod 360) \ 90, Rotation)
            End Get
            Set(value As Rotation)
                Live().Rotate = CInt(value) * 90
            End Set
        End Property
        ' The page drawn at 36 dpi, as RGB pixels.
        Private Function Pixels() As Byte()
            Dim w, h As Integer
            Return ReadPpm(RenderPage(Doc.Snapshot(), Index + 1, "-r 36"), w, h)
        End Function
        ' Rgb when a drawn pixel has colour, BlackAndWhite when all are black or white, else Grayscale.
        Public ReadOnly Property ColorType As ColorType
            Get
                Dim rgb As Byte() = Pixels()
                Dim result As ColorType = ColorType.BlackAndWhite
                For k As Integer = 0 To rgb.Length - 3 Step 3
                    Dim r As Integer = rgb(k), g As Integer = rgb(k + 1), b As Integer = rgb(k + 2)
                    If Math.Max(r, Math.Max(g, b)) - Math.Min(r, Math.Min(g, b)) > 16 Then Return ColorType.Rgb
                    If r > 16 AndAlso r < 240 Then result = ColorType.Grayscale
                Next
                Return result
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
        ''' <summary>Sets the media box to width x height points from the origin, dropping any crop box.</summary>
        Public Sub SetPageSize(width As Double, height As Double)
            Dim pp As PdfPage = Live()
            pp.MediaBox = New PdfRectangle(New XPoint(0, 0), New XPoint(width, height))
            pp.Elements.Remove("/CropBox")
        End Sub
        Public Sub AddStamp(stamp As Stamp)
            stamp.Draw(Me)
        End Sub
        ' True when the share of the page's pixels that are not white is at most fillThresholdFactor (0..1).
        Public Function IsBlank(fillThresholdFactor As Double) As Boolean
            Dim rgb As Byte() = Pixels()
            Dim filled As Integer = 0
            For k As Integer = 0 To rgb.Length - 3 Step 3
                If rgb(k) < 240 OrElse rgb(k + 1) < 240 OrElse rgb(k + 2) < 240 Then filled += 1
            Next
            Return filled <= fillThresholdFactor * (rgb.Length \ 3)
        End Function
        Public Sub Accept(visitor As ImagePlacementAbsorber)
            visitor.Visit(Me)
        End Sub
        Public Sub Accept(visitor As Text.TextFragmentAbsorber)
            visitor.Visit(Me)
        End Sub
        Public Sub Accept(visitor As Text.ParagraphAbsorber)
            visitor.Visit(Me)
        End Sub
        Public Sub Accept(visitor As Text.TableAbsorber)
            visitor.Visit(Me)
        End Sub
    End Class

    ''' <summary>The size of a page in points, read from and written to its media box.</summary>
    Partial Public Class PageInfo
        Private ReadOnly _page As Page
        Friend Sub New(page As Page)
            _page = page
        End Sub
        Public Property Width As Double
            Get
                Return _page.PdfPage.MediaBox.Width
            End Get
            Set(value As Double)
                Dim r As PdfRectangle = _page.PdfPage.MediaBox
                _page.Live().MediaBox = New PdfRectangle(New XPoint(r.X1, r.Y1), New XPoint(r.X1 + value, r.Y2))
            End Set
        End Property
        Public Property Height As Double
            Get
                Return _page.PdfPage.MediaBox.Height
            End Get
            Set(value As Double)
                Dim r As PdfRectangle = _page.PdfPage.MediaBox
                _page.Live().MediaBox = New PdfRectangle(New XPoint(r.X1, r.Y1), New XPoint(r.X2, r.Y1 + value))
            End Set
        End Property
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
        Private ReadOnly _doc As Document
        Friend Sub New(doc As Document)
            _doc = doc
        End Sub
        ' Removes all bookmarks.
        Public Sub Delete()
            Dim pdf As PdfDocument = _doc.Live()
            pdf.Internals.Catalog.Elements.Remove("/Outlines")
            pdf.Outlines.Clear()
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
