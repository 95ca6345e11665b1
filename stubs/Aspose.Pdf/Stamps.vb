' Stand-in for Aspose.Pdf (a paid library that can't be had): image and text stamps, drawn on pages through PDFsharp's XGraphics.
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

Namespace Global.Aspose.Pdf
    ''' <summary>Something drawn on a page; XIndent and YIndent place its lower-left corner, in points from the page's lower-left corner.</summary>
    Partial Public MustInherit Class Stamp
        Public Property XIndent As Double
        Public Property YIndent As Double
        Public Property Width As Double
        Public Property Height As Double
        ''' <summary>True draws the stamp behind the page's content.</summary>
        Public Property Background As Boolean
        Public Property Opacity As Double = 1
        ''' <summary>Degrees, counter-clockwise, about the stamp's centre.</summary>
        Public Property RotateAngle As Double

        Friend MustOverride Sub Draw(page As Page)

        ''' <summary>Marks the content stream that the last drawing added (first when behind, else last) as a stamp, with a new id, its
        ''' text and its box, so that PdfContentEditor finds and deletes it.</summary>
        Friend Sub Mark(page As Page, text As String, w As Double, h As Double)
            Dim pp As PdfPage = page.PdfPage
            Dim stream As PdfDictionary = CType(pp.Contents.Elements.GetObject(If(Background, 0, pp.Contents.Elements.Count - 1)), PdfDictionary)
            Dim info As New PdfDictionary(page.Doc.Pdf)
            info.Elements.SetInteger("/Id", Facades.PdfContentEditor.NextStampId(page.Doc.Pdf))
            info.Elements("/Text") = New PdfString(text, PdfStringEncoding.Unicode)
            info.Elements("/Rect") = New PdfRectangle(New XPoint(XIndent, YIndent), New XPoint(XIndent + w, YIndent + h))
            stream.Elements(Facades.PdfContentEditor.StampKey) = info
        End Sub

        ''' <summary>Opens XGraphics on the page, turned by RotateAngle about the centre of the box (x, yTop, w, h) in XGraphics' top-down coordinates;
        ''' the turned box's bounding box has its lower-left corner at XIndent, YIndent.</summary>
        Friend Function Open(page As Page, w As Double, h As Double, ByRef x As Double, ByRef yTop As Double) As XGraphics
            Dim pp As PdfPage = page.Live()
            Dim gfx As XGraphics = XGraphics.FromPdfPage(pp, If(Background, XGraphicsPdfPageOptions.Prepend, XGraphicsPdfPageOptions.Append))
            Dim a As Double = RotateAngle * Math.PI / 180
            Dim turnedW As Double = Math.Abs(w * Math.Cos(a)) + Math.Abs(h * Math.Sin(a)), turnedH As Double = Math.Abs(w * Math.Sin(a)) + Math.Abs(h * Math.Cos(a))
            x = XIndent + (turnedW - w) / 2
            yTop = gfx.PageSize.Height - YIndent - turnedH + (turnedH - h) / 2
            If RotateAngle <> 0 Then gfx.RotateAtTransform(-RotateAngle, New XPoint(x + w / 2, yTop + h / 2))
            Return gfx
        End Function
    End Class

    ''' <summary>A picture stamp; Width and Height start as the picture's size in points (pixels at its resolution).</summary>
    Partial Public Class ImageStamp
        Inherits Stamp
        Private ReadOnly _bytes As Byte()

        Public Sub New(imageFile As String)
            _bytes = File.ReadAllBytes(imageFile)
            Using img As System.Drawing.Image = System.Drawing.Image.FromStream(New MemoryStream(_bytes))
                Width = img.Width * 72.0 / Dpi(img.HorizontalResolution)
                Height = img.Height * 72.0 / Dpi(img.VerticalResolution)
            End Using
        End Sub

        ''' <summary>Dots per inch, whole (a PNG stores dots per metre: 3779 for 96); 96 where the picture has none.</summary>
        Private Shared Function Dpi(resolution As Single) As Double
            Return If(resolution > 0, Math.Round(resolution), 96)
        End Function

        ''' <summary>The picture as PDFsharp reads it: a JPEG as it is, anything else as PNG, with Opacity put into its alpha.</summary>
        Private Function PictureStream() As Stream
            If Opacity >= 1 AndAlso _bytes.Length > 2 AndAlso _bytes(0) = &HFF AndAlso _bytes(1) = &HD8 Then Return New MemoryStream(_bytes)
            Using img As System.Drawing.Image = System.Drawing.Image.FromStream(New MemoryStream(_bytes))
                Using bmp As New System.Drawing.Bitmap(img.Width, img.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
                    Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
                        Dim cm As New System.Drawing.Imaging.ColorMatrix() With {.Matrix33 = CSng(Math.Max(0, Math.Min(1, Opacity)))}
                        Dim attributes As New System.Drawing.Imaging.ImageAttributes()
                        attributes.SetColorMatrix(cm)
                        g.DrawImage(img, New System.Drawing.Rectangle(0, 0, img.Width, img.Height), 0, 0, img.Width, img.Height, System.Drawing.GraphicsUnit.Pixel, attributes)
                    End Using
                    Dim ms As New MemoryStream()
                    bmp.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
                    ms.Position = 0
                    Return ms
                End Using
            End Using
        End Function

        Friend Overrides Sub Draw(page As Page)
            Dim x, yTop As Double
            Using gfx As XGraphics = Open(page, Width, Height, x, yTop)
                Dim picture As PdfSharp.Drawing.XImage = PdfSharp.Drawing.XImage.FromStream(PictureStream())
                gfx.DrawImage(picture, x, yTop, Width, Height)
            End Using
            Mark(page, "", Width, Height)
        End Sub
    End Class

    Partial Public Class TextStamp
        Inherits Stamp
        Private ReadOnly _value As String
        Private ReadOnly _textState As Text.TextState

        Public Sub New(value As String)
            Me.New(value, New Text.TextState())
        End Sub
        Public Sub New(value As String, textState As Text.TextState)
            _value = value
            _textState = textState
        End Sub
        Public ReadOnly Property TextState As Text.TextState
            Get
                Return _textState
            End Get
        End Property
        Friend ReadOnly Property Value As String
            Get
                Return _value
            End Get
        End Property

        ' The text in TextState's font, size and colour, its box's lower-left corner at XIndent, YIndent.
        Friend Overrides Sub Draw(page As Page)
            Dim font As XFont = Text.FcFontResolver.FontFor(If(_textState.Font Is Nothing, Nothing, _textState.Font.FontName), _textState.FontSize, _value)
            Dim c As Color = If(_textState.ForegroundColor, Color.Black)
            Dim brush As New XSolidBrush(XColor.FromArgb(CInt(255 * Math.Max(0, Math.Min(1, Opacity))), c.R, c.G, c.B))
            Dim size As XSize
            Using measure As XGraphics = XGraphics.CreateMeasureContext(New XSize(1000, 1000), XGraphicsUnit.Point, XPageDirection.Downwards)
                size = measure.MeasureString(_value, font)
            End Using
            Dim x, yTop As Double
            Using gfx As XGraphics = Open(page, size.Width, size.Height, x, yTop)
                If _textState.BackgroundColor IsNot Nothing Then
                    Dim b As Color = _textState.BackgroundColor
                    gfx.DrawRectangle(New XSolidBrush(XColor.FromArgb(b.R, b.G, b.B)), x, yTop, size.Width, size.Height)
                End If
                gfx.DrawString(_value, font, brush, New XRect(x, yTop, size.Width, size.Height), XStringFormats.TopLeft)
            End Using
            Mark(page, _value, size.Width, size.Height)
        End Sub
    End Class
End Namespace
