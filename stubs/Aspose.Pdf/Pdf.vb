' Stand-in for Aspose.Pdf (a paid library that can't be had): only the members the parts call; it hands on to PDFsharp, PdfPig and poppler-utils' pdftoppm.
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

Namespace Global.Aspose.Pdf
    Public Class License
        Public Sub SetLicense(licenseName As String)
            ' This stub throws whatever name it is given, so a caller has to catch the exception
            ' to carry on, whereas Aspose.Pdf's License.SetLicense loads the named licence and
            ' throws only when it cannot be found or read.
            Throw New InvalidOperationException("No licence for Aspose.Pdf: the stand-in runs only as a trial.")
        End Sub
    End Class

    Public Enum SaveFormat
        ''' <summary>
        ''' Only Pdf exists in this stub, whereas Aspose.Pdf's SaveFormat also names other output
        ''' formats such as Doc and Html.
        ''' </summary>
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
        Friend ReadOnly Pending As New List(Of Action)                ' drawings to make before the document is next read or saved

        Public Sub New()
            _pdf = New PdfDocument()
        End Sub
        Public Sub New(filename As String)
            _fileName = filename
            Load(File.ReadAllBytes(filename))
        End Sub
        ' A document opened with its password is held decrypted, so it is rendered, and saved, without the encryption.
        Public Sub New(filename As String, password As String)
            _fileName = filename
            Load(File.ReadAllBytes(filename), password)
            ' Decrypt runs straight away in this stub, so any later save is unencrypted, whereas
            ' Aspose.Pdf keeps the encryption of a document opened with a password until Decrypt
            ' is called.
            Decrypt()
        End Sub
        Public Sub New(input As Stream)
            Dim ms As New MemoryStream()
            input.CopyTo(ms)
            Load(ms.ToArray())
        End Sub
        Private Sub Load(bytes As Byte(), Optional password As String = Nothing)
            Try
                _pdf = PdfReader.Open(New MemoryStream(bytes), password, PdfDocumentOpenMode.Modify)
                _bytes = bytes
            Catch ex As PdfReaderException When ex.Message.Contains("owner password")
                ' PDFsharp changes a document locked by an owner password only through a copy of its pages.
                Dim locked As PdfDocument = PdfReader.Open(New MemoryStream(bytes), password, PdfDocumentOpenMode.Import)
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
            Text.TextFragment.Strike(TextEdits)
            For Each fragment As Text.TextFragment In TextEdits.ToArray()
                fragment.Apply()
            Next
            For Each draw As Action In Pending.ToArray()
                draw()
            Next
            Pending.Clear()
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
                Return New EmbeddedFileCollection(Me)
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
                ' Only a JavascriptAction is written in this stub, and any other value just
                ' removes the open action, whereas Aspose.Pdf also writes other actions, such as a
                ' GoToAction.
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
            ' The format is ignored and the document is always written as PDF, whereas Aspose.Pdf
            ' converts the document to the format asked for.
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
            _pdf = Nothing   ' a disposed document can be neither read nor saved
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
                ' A crop box reaching outside the media box would be cut by it, so the media box grows to take it in.
                Dim pp As PdfPage = Live(), m As PdfRectangle = pp.MediaBox
                If value.LLX < m.X1 OrElse value.LLY < m.Y1 OrElse value.URX > m.X2 OrElse value.URY > m.Y2 Then
                    pp.MediaBox = New PdfRectangle(New XPoint(Math.Min(m.X1, value.LLX), Math.Min(m.Y1, value.LLY)), New XPoint(Math.Max(m.X2, value.URX), Math.Max(m.Y2, value.URY)))
                End If
                pp.CropBox = ToPdfRect(value)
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
                Return New Annotations.AnnotationCollection(Me)
            End Get
        End Property
        Public ReadOnly Property Contents As OperatorCollection
            Get
                Return New OperatorCollection(Me)
            End Get
        End Property
        Public ReadOnly Property Paragraphs As Paragraphs
            Get
                Return New Paragraphs(Me)
            End Get
        End Property
        ''' <summary>Sets the media box to width x height points from the origin; a crop box stays.</summary>
        Public Sub SetPageSize(width As Double, height As Double)
            Live().MediaBox = New PdfRectangle(New XPoint(0, 0), New XPoint(width, height))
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

    ''' <summary>The size in pixels of a picture placed on a page.</summary>
    Partial Public Class XImage
        Public Property Width As Integer
        Public Property Height As Integer
    End Class

    ''' <summary>Finds the pictures placed on pages, through PdfPig.</summary>
    Partial Public Class ImagePlacementAbsorber
        Public ReadOnly Property ImagePlacements As New ImagePlacementCollection
        Public Sub Visit(page As Page)
            Dim number As Integer = page.Index + 1
            Using pig As UglyToad.PdfPig.PdfDocument = UglyToad.PdfPig.PdfDocument.Open(page.Doc.Snapshot())
                Dim sameSize As New Dictionary(Of String, Integer)
                For Each picture As UglyToad.PdfPig.Content.IPdfImage In pig.GetPage(number).GetImages()
                    Dim size As String = picture.WidthInSamples & "x" & picture.HeightInSamples
                    Dim n As Integer = 0
                    sameSize.TryGetValue(size, n)
                    sameSize(size) = n + 1
                    Dim bytes As Byte() = picture.RawMemory.ToArray()
                    Dim png As Byte() = Nothing
                    If Not (bytes.Length > 2 AndAlso bytes(0) = &HFF AndAlso bytes(1) = &HD8) Then
                        If Not picture.TryGetPng(png) Then png = Nothing
                        bytes = Nothing
                    End If
                    ImagePlacements.Add(New ImagePlacement(page, picture.WidthInSamples, picture.HeightInSamples, n,
                        New Rectangle(picture.Bounds.Left, picture.Bounds.Bottom, picture.Bounds.Right, picture.Bounds.Top), bytes, png))
                Next
            End Using
        End Sub
        Public Sub Visit(pdf As Document)
            For Each page As Page In pdf.Pages
                Visit(page)
            Next
        End Sub
    End Class

    Partial Public Class ImagePlacementCollection
        Inherits List(Of ImagePlacement)
        Default Public Shadows ReadOnly Property Item(index As Integer) As ImagePlacement
            Get
                Return MyBase.Item(index - 1)
            End Get
        End Property
    End Class

    ''' <summary>A picture on a page: its size in pixels, its place in points, its bytes (JPEG as stored, else PNG).</summary>
    Partial Public Class ImagePlacement
        Private ReadOnly _page As Page
        Private ReadOnly _nth As Integer          ' how many pictures of the same size come before it on the page
        Private ReadOnly _jpeg, _png As Byte()

        Friend Sub New(page As Page, width As Integer, height As Integer, nth As Integer, rect As Rectangle, jpeg As Byte(), png As Byte())
            _page = page : _nth = nth : _jpeg = jpeg : _png = png
            Image = New XImage With {.Width = width, .Height = height}
            Rectangle = rect
        End Sub
        Public ReadOnly Property Image As XImage
        Public ReadOnly Property Rectangle As Rectangle

        ''' <summary>Writes the picture as a JPEG.</summary>
        Public Sub Save(output As Stream)
            Save(output, System.Drawing.Imaging.ImageFormat.Jpeg)
        End Sub
        Public Sub Save(output As Stream, format As System.Drawing.Imaging.ImageFormat)
            If _jpeg IsNot Nothing AndAlso format.Equals(System.Drawing.Imaging.ImageFormat.Jpeg) Then
                output.Write(_jpeg, 0, _jpeg.Length)
                Return
            End If
            If _jpeg Is Nothing AndAlso _png Is Nothing Then Throw New NotSupportedException("PdfPig cannot decode this picture.")
            Using picture As System.Drawing.Image = System.Drawing.Image.FromStream(New MemoryStream(If(_jpeg, _png)))
                picture.Save(output, format)
            End Using
        End Sub

        ''' <summary>Hides the picture: the page's resource name for it now names an empty drawing (other pages keep theirs).</summary>
        Public Sub Hide()
            Dim pp As PdfPage = _page.Live()
            Dim pdf As PdfDocument = _page.Doc.Pdf
            Dim oldResources As PdfDictionary = pp.Elements.GetDictionary("/Resources")
            If oldResources Is Nothing Then Return
            Dim oldXObjects As PdfDictionary = oldResources.Elements.GetDictionary("/XObject")
            If oldXObjects Is Nothing Then Return
            Dim resources As PdfDictionary = CopyOf(pdf, oldResources), xobjects As PdfDictionary = CopyOf(pdf, oldXObjects)
            resources.Elements("/XObject") = xobjects
            pp.Elements("/Resources") = resources
            Dim n As Integer = 0
            For Each key As String In xobjects.Elements.Keys.ToArray()
                Dim x As PdfDictionary = TryCast(xobjects.Elements.GetObject(key), PdfDictionary)
                If x Is Nothing OrElse x.Elements.GetName("/Subtype") <> "/Image" Then Continue For
                If x.Elements.GetInteger("/Width") <> Image.Width OrElse x.Elements.GetInteger("/Height") <> Image.Height Then Continue For
                If n = _nth Then
                    Dim empty As New PdfDictionary(pdf)
                    empty.Elements.SetName("/Type", "/XObject")
                    empty.Elements.SetName("/Subtype", "/Form")
                    empty.Elements("/BBox") = New PdfRectangle(New XPoint(0, 0), New XPoint(1, 1))
                    empty.CreateStream(New Byte() {})
                    pdf.Internals.AddObject(empty)
                    xobjects.Elements(key) = empty.Reference
                    Return
                End If
                n += 1
            Next
        End Sub

        Private Shared Function CopyOf(pdf As PdfDocument, source As PdfDictionary) As PdfDictionary
            Dim result As New PdfDictionary(pdf)
            For Each key As String In source.Elements.Keys
                result.Elements(key) = source.Elements(key)
            Next
            Return result
        End Function
    End Class

    ''' <summary>The content of a page, taken whole: PDFsharp copies it with its resources, in the page's own coordinates.</summary>
    Partial Public Class [Operator]
        Friend ReadOnly Source As Page
        Friend Sub New(source As Page)
            Me.Source = source
        End Sub
    End Class

    Partial Public Class OperatorCollection
        Implements IEnumerable
        Private ReadOnly _page As Page
        Friend Sub New(page As Page)
            _page = page
        End Sub
        ''' <summary>Puts the content (and resources) of the operator's page on this page, in place of what it had.</summary>
        Public Sub Add(op As [Operator])
            Dim copy As PdfPage = op.Source.Doc.ImportSource().Pages(op.Source.Index)
            Dim pdf As PdfDocument = _page.Doc.Live()
            ' Add replaces this page's content and resources with the whole of another page,
            ' whereas Aspose.Pdf's OperatorCollection.Add appends one operator to the page's
            ' content.
            Dim carrier As PdfPage = pdf.AddPage(copy)
            _page.PdfPage.Elements("/Resources") = carrier.Elements("/Resources")
            _page.PdfPage.Elements("/Contents") = carrier.Elements("/Contents")
            pdf.Pages.Remove(carrier)
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' Enumeration yields a single Operator that stands for the whole page in this stub,
            ' not each content-stream operator as in Aspose.Pdf.
            Return New List(Of [Operator]) From {New [Operator](_page)}.GetEnumerator()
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

    ''' <summary>Paragraphs put on a page; a Graph is drawn when the document is saved, its lower-left corner at the crop box's.</summary>
    Partial Public Class Paragraphs
        Private ReadOnly _page As Page
        Friend Sub New(page As Page)
            _page = page
        End Sub
        Public Sub Add(paragraph As BaseParagraph)
            Dim graph As Drawing.Graph = TryCast(paragraph, Drawing.Graph)
            ' Any paragraph other than a Graph is refused in this stub, whereas Aspose.Pdf's
            ' Paragraphs.Add also takes paragraphs such as a TextFragment, an Image or a Table.
            If graph Is Nothing Then Throw New NotSupportedException("Only a Graph can be added to a page here.")
            Dim page As Page = _page
            _page.Doc.Pending.Add(Sub() graph.Draw(page))
        End Sub
    End Class

    ''' <summary>The files attached to the document (/Names /EmbeddedFiles).</summary>
    Partial Public Class EmbeddedFileCollection
        Implements IEnumerable
        Private ReadOnly _doc As Document
        Friend Sub New(doc As Document)
            _doc = doc
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim result As New List(Of FileSpecification)
            Dim names As PdfDictionary = _doc.Pdf.Internals.Catalog.Elements.GetDictionary("/Names")
            Dim files As PdfDictionary = If(names Is Nothing, Nothing, names.Elements.GetDictionary("/EmbeddedFiles"))
            If files IsNot Nothing Then Collect(files, result)
            Return result.GetEnumerator()
        End Function
        ' Walks a name tree: /Names holds name, file specification pairs; /Kids holds subtrees.
        Private Shared Sub Collect(node As PdfDictionary, result As List(Of FileSpecification))
            Dim pairs As PdfArray = TryCast(node.Elements.GetObject("/Names"), PdfArray)
            If pairs IsNot Nothing Then
                For i As Integer = 1 To pairs.Elements.Count - 1 Step 2
                    Dim spec As FileSpecification = FileSpecification.Read(TryCast(pairs.Elements.GetObject(i), PdfDictionary))
                    If spec IsNot Nothing Then result.Add(spec)
                Next
            End If
            Dim kids As PdfArray = TryCast(node.Elements.GetObject("/Kids"), PdfArray)
            If kids IsNot Nothing Then
                For i As Integer = 0 To kids.Elements.Count - 1
                    Collect(TryCast(kids.Elements.GetObject(i), PdfDictionary), result)
                Next
            End If
        End Sub
    End Class

    ''' <summary>A file specification with its embedded file (/EF) read out.</summary>
    Partial Public Class FileSpecification
        Public Property Name As String
        Public Property Description As String
        Public Property MIMEType As String
        Public Property Contents As Stream
        Public Property Params As FileParams
        Friend Shared Function Read(spec As PdfDictionary) As FileSpecification
            If spec Is Nothing Then Return Nothing
            Dim result As New FileSpecification With {
                .Name = If(spec.Elements.ContainsKey("/UF"), spec.Elements.GetString("/UF"), spec.Elements.GetString("/F")),
                .Description = spec.Elements.GetString("/Desc")}
            Dim ef As PdfDictionary = spec.Elements.GetDictionary("/EF")
            Dim file As PdfDictionary = If(ef Is Nothing, Nothing, TryCast(If(ef.Elements.GetObject("/F"), ef.Elements.GetObject("/UF")), PdfDictionary))
            If file IsNot Nothing AndAlso file.Stream IsNot Nothing Then
                result.Contents = New MemoryStream(file.Stream.UnfilteredValue)
                If file.Elements.ContainsKey("/Subtype") Then result.MIMEType = file.Elements.GetName("/Subtype").TrimStart("/"c).Replace("#2F", "/").Replace("#2f", "/")
                Dim params As PdfDictionary = file.Elements.GetDictionary("/Params")
                If params IsNot Nothing Then result.Params = New FileParams With {.Size = params.Elements.GetInteger("/Size")}
            End If
            Return result
        End Function
    End Class

    Partial Public Class FileParams
        Public Property Size As Integer
    End Class
End Namespace
