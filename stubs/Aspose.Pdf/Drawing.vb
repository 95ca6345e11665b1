' Stand-in for Aspose.Pdf (a paid library that can't be had): the vector shapes the parts draw on a page, drawn through PDFsharp's XGraphics.
Imports PdfSharp.Drawing

Namespace Global.Aspose.Pdf.Drawing
    Partial Public Class GraphInfo
        Public Property Color As Color
    End Class

    Partial Public Class Shape
        Public Property GraphInfo As New GraphInfo
    End Class

    Partial Public Class Rectangle
        Inherits Shape
        Public Sub New(left As Single, bottom As Single, width As Single, height As Single)
            Me.Left = left : Me.Bottom = bottom : Me.Width = width : Me.Height = height
        End Sub
        Public Property Left As Single
        Public Property Bottom As Single
        Public Property Width As Single
        Public Property Height As Single
        Public Property Text As Text.TextFragment
    End Class

    Partial Public Class Graph
        Inherits BaseParagraph
        Public Sub New(width As Double, height As Double)
            Me.Width = width : Me.Height = height
        End Sub
        Public Property Width As Double
        Public Property Height As Double
        Public ReadOnly Property Shapes As New List(Of Shape)

        ''' <summary>Draws the rectangles (their outline in GraphInfo.Color, their text at their lower-left corner) from the crop box's corner.</summary>
        Friend Sub Draw(page As Page)
            Dim box As Aspose.Pdf.Rectangle = page.CropBox
            Using gfx As XGraphics = XGraphics.FromPdfPage(page.Live(), XGraphicsPdfPageOptions.Append)
                Dim h As Double = gfx.PageSize.Height
                ' Only Rectangle shapes are drawn here, and any other shape in Shapes is skipped,
                ' whereas Aspose.Pdf draws every shape a Graph holds.
                For Each r As Rectangle In Shapes.OfType(Of Rectangle)()
                    Dim c As Color = If(r.GraphInfo.Color, Color.Black)
                    Dim pen As New XPen(XColor.FromArgb(c.R, c.G, c.B), 1)
                    Dim x As Double = box.LLX + r.Left, y As Double = box.LLY + r.Bottom
                    gfx.DrawRectangle(pen, x, h - y - r.Height, r.Width, r.Height)
                    If r.Text IsNot Nothing AndAlso Not String.IsNullOrEmpty(r.Text.Text) Then
                        Dim font As XFont = Text.FcFontResolver.FontFor(Nothing, r.Text.TextState.FontSize, r.Text.Text)
                        gfx.DrawString(r.Text.Text, font, New XSolidBrush(XColor.FromArgb(c.R, c.G, c.B)), x, h - y, XStringFormats.BaseLineLeft)
                    End If
                Next
            End Using
        End Sub
    End Class
End Namespace
