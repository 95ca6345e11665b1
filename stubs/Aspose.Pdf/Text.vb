' Stand-in for Aspose.Pdf (a paid library that can't be had): text reading and text states; a page's text is read through PdfPig.
Imports PdfSharp.Drawing
Imports UglyToad.PdfPig.Content

Namespace Global.Aspose.Pdf.Text
    Partial Public Class Font
        Public Property FontName As String
    End Class

    Partial Public Class FontRepository
        Public Shared Function FindFont(fontName As String) As Font
            Return New Font With {.FontName = fontName}
        End Function
        Public Shared Function FindFont(fontName As String, ignoreCase As Boolean) As Font
            Return New Font With {.FontName = fontName}
        End Function
    End Class

    Partial Public Class TextState
        Public Property Font As Font
        Public Property FontSize As Single = 12
        Public Property ForegroundColor As Color
        Public Property BackgroundColor As Color
    End Class

    Partial Public Class Position
        Public Sub New(xIndent As Double, yIndent As Double)
            Me.XIndent = xIndent : Me.YIndent = yIndent
        End Sub
        Public Property XIndent As Double
        Public Property YIndent As Double
    End Class

    Partial Public Class TextSegment
        Public Property Text As String
    End Class

    ''' <summary>A run of text; one read from a page is redrawn there, when its Text or colours change, as the document is saved.</summary>
    Partial Public Class TextFragment
        Inherits BaseParagraph
        Private _page As Page
        Private _drawnText As String
        Private _drawnForeground, _drawnBackground As Color
        Private _glyphs As Dictionary(Of Integer, Double)   ' the page's glyphs behind the text, by their number, with their widths
        Private _letterCount As Integer                     ' the glyphs the page had when they were numbered
        Private _struck As Boolean                          ' its old glyphs are out of the page, so it needs no cover

        Public Sub New()
        End Sub
        Public Sub New(text As String)
            Me.Text = text
        End Sub
        Friend Sub New(page As Page, text As String, letters As List(Of Letter), Optional source As PageText = Nothing)
            Me.Text = text
            _page = page
            _drawnText = text
            If source IsNot Nothing Then
                _letterCount = source.LetterCount
                _glyphs = New Dictionary(Of Integer, Double)
                For Each l As Letter In letters
                    If l.PointSize > 0 Then _glyphs(source.Order(l)) = 1000 * Math.Sqrt((l.EndBaseLine.X - l.StartBaseLine.X) ^ 2 + (l.EndBaseLine.Y - l.StartBaseLine.Y) ^ 2) / l.PointSize
                Next
            End If
            Dim first As Letter = letters(0)
            Position = New Position(first.StartBaseLine.X, first.StartBaseLine.Y)
            Rectangle = New Rectangle(letters.Min(Function(l) l.GlyphRectangle.Left), letters.Min(Function(l) l.GlyphRectangle.Bottom),
                                      letters.Max(Function(l) l.GlyphRectangle.Right), letters.Max(Function(l) l.GlyphRectangle.Top))
            TextState.FontSize = CSng(If(first.PointSize > 0, first.PointSize, first.FontSize))
            TextState.Font = New Font With {.FontName = first.FontName}
            page.Doc.TextEdits.Add(Me)
        End Sub
        Public Property Text As String
        Public Property Position As Position
        Public Property Rectangle As Rectangle
        Public ReadOnly Property TextState As New TextState
        Public ReadOnly Property Segments As List(Of TextSegment)
            Get
                Return New List(Of TextSegment) From {New TextSegment With {.Text = Text}}
            End Get
        End Property

        ''' <summary>True when Apply draws the text again: its text or its colour changed.</summary>
        Private ReadOnly Property Redrawn As Boolean
            Get
                Return Text <> _drawnText OrElse TextState.ForegroundColor IsNot _drawnForeground
            End Get
        End Property

        ''' <summary>Takes the old glyphs of the fragments to be drawn again out of their pages' content, a page at a time, before
        ''' they are drawn; the other fragments read from such a page are no longer matched to its glyphs.</summary>
        Friend Shared Sub Strike(edits As List(Of TextFragment))
            For Each group In edits.Where(Function(f) f._glyphs IsNot Nothing AndAlso f.Redrawn).GroupBy(Function(f) f._page).ToList()
                Dim glyphs As New Dictionary(Of Integer, Double)
                For Each f As TextFragment In group
                    For Each g In f._glyphs
                        glyphs(g.Key) = g.Value
                    Next
                Next
                Dim struck As Boolean = TextStrike.Strike(group.Key.Live(), glyphs, group.First()._letterCount)
                For Each f As TextFragment In group
                    f._struck = struck
                Next
                For Each f As TextFragment In edits.Where(Function(x) x._page Is group.Key)
                    f._glyphs = Nothing
                Next
            Next
        End Sub

        ''' <summary>Draws a change: new text over a box (its background colour; white where the old glyphs could not be struck out) that hides the old, or a highlight behind the old text.</summary>
        Friend Sub Apply()
            Dim fg As Color = TextState.ForegroundColor, bg As Color = TextState.BackgroundColor
            Dim textChanged As Boolean = Redrawn
            If Not textChanged AndAlso bg Is _drawnBackground Then Return
            Dim cover As Boolean = (textChanged AndAlso Not _struck) OrElse bg IsNot Nothing
            Dim pp As PdfSharp.Pdf.PdfPage = _page.Live()
            ' A struck-out fragment deleted leaves nothing to draw (and PDFsharp writes an empty drawing as a broken stream).
            If cover OrElse (textChanged AndAlso Not String.IsNullOrEmpty(Text)) Then
                Using gfx As XGraphics = XGraphics.FromPdfPage(pp, If(textChanged, XGraphicsPdfPageOptions.Append, XGraphicsPdfPageOptions.Prepend))
                    Dim h As Double = gfx.PageSize.Height
                    Dim box As New XRect(Rectangle.LLX - 1, h - Rectangle.URY - 1, Rectangle.Width + 2, Rectangle.Height + 2)
                    If cover Then
                        Dim fill As Color = If(bg, Color.FromRgb(System.Drawing.Color.White))
                        gfx.DrawRectangle(New XSolidBrush(XColor.FromArgb(fill.R, fill.G, fill.B)), box)
                    End If
                    If textChanged AndAlso Not String.IsNullOrEmpty(Text) Then
                        Dim c As Color = If(fg, Color.Black)
                        Dim font As XFont = FcFontResolver.FontFor(TextState.Font?.FontName, TextState.FontSize, Text)
                        gfx.DrawString(Text, font, New XSolidBrush(XColor.FromArgb(c.R, c.G, c.B)), Position.XIndent, h - Position.YIndent, XStringFormats.BaseLineLeft)
                    End If
                End Using
            End If
            _drawnText = Text : _drawnForeground = fg : _drawnBackground = bg : _struck = False
        End Sub
    End Class

    ''' <summary>Fragments counted from 1, as Aspose counts them.</summary>
    Partial Public Class TextFragmentCollection
        Inherits List(Of TextFragment)
        Default Public Shadows ReadOnly Property Item(index As Integer) As TextFragment
            Get
                Return MyBase.Item(index - 1)
            End Get
        End Property
    End Class

    ''' <summary>A page's text as PdfPig reads it: lines from the top down, each split into runs where the gap is wider than a letter.</summary>
    Friend Class PageText
        Friend ReadOnly Page As Page
        Friend ReadOnly Lines As New List(Of List(Of TextFragment))
        Private ReadOnly _text As New System.Text.StringBuilder()
        Private ReadOnly _letterAt As New List(Of Letter)   ' the letter behind each character of _text (Nothing for added spaces and breaks)
        Friend ReadOnly Order As New Dictionary(Of Letter, Integer)   ' each letter's number in the order PdfPig read them, as drawn
        Friend LetterCount As Integer

        Friend Sub New(page As Page)
            Me.Page = page
            Dim number As Integer = page.Index + 1
            Dim letters As List(Of Letter)
            Using pig As UglyToad.PdfPig.PdfDocument = UglyToad.PdfPig.PdfDocument.Open(page.Doc.Snapshot())
                Dim all As IReadOnlyList(Of Letter) = pig.GetPage(number).Letters
                For i As Integer = 0 To all.Count - 1
                    Order(all(i)) = i
                Next
                LetterCount = all.Count
                letters = all.Where(Function(l) Not String.IsNullOrWhiteSpace(l.Value)).
                    OrderByDescending(Function(l) l.StartBaseLine.Y).ToList()
            End Using
            Dim rows As New List(Of List(Of Letter))
            For Each l As Letter In letters
                Dim size As Double = Math.Max(1, l.PointSize)
                If rows.Count = 0 OrElse Math.Abs(rows.Last()(0).StartBaseLine.Y - l.StartBaseLine.Y) > size * 0.4 Then rows.Add(New List(Of Letter))
                rows.Last().Add(l)
            Next
            For Each row As List(Of Letter) In rows
                Dim line As New List(Of TextFragment)
                Dim run As New List(Of Letter), runText As New System.Text.StringBuilder()
                For Each l As Letter In row.OrderBy(Function(x) x.StartBaseLine.X)
                    If run.Count > 0 Then
                        Dim prev As Letter = run.Last()
                        Dim gap As Double = l.StartBaseLine.X - prev.EndBaseLine.X
                        Dim size As Double = Math.Max(1, prev.PointSize)
                        If gap > size Then
                            AddRun(line, run, runText)
                            run = New List(Of Letter) : runText = New System.Text.StringBuilder()
                        ElseIf gap > size * 0.15 Then
                            runText.Append(" "c) : _letterAt.Add(Nothing) : _text.Append(" "c)
                        End If
                    End If
                    run.Add(l) : runText.Append(l.Value)
                    _text.Append(l.Value)
                    For k As Integer = 1 To l.Value.Length
                        _letterAt.Add(l)
                    Next
                Next
                If run.Count > 0 Then AddRun(line, run, runText)
                Lines.Add(line)
            Next
        End Sub

        Private Sub AddRun(line As List(Of TextFragment), run As List(Of Letter), runText As System.Text.StringBuilder)
            line.Add(New TextFragment(Page, runText.ToString(), run, Me))
            _text.Append(vbLf) : _letterAt.Add(Nothing)
        End Sub

        Friend ReadOnly Property Fragments As IEnumerable(Of TextFragment)
            Get
                Return Lines.SelectMany(Function(l) l)
            End Get
        End Property

        ''' <summary>Fragments for each match of the phrase (a regular expression when asked), in any case; runs are separate lines.</summary>
        Friend Function Find(phrase As String, isRegex As Boolean) As List(Of TextFragment)
            Dim pattern As String = If(isRegex, phrase, System.Text.RegularExpressions.Regex.Escape(phrase))
            Dim result As New List(Of TextFragment)
            For Each m As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(_text.ToString(), pattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                Dim used As New List(Of Letter)
                For i As Integer = m.Index To m.Index + m.Length - 1
                    If _letterAt(i) IsNot Nothing AndAlso Not used.Contains(_letterAt(i)) Then used.Add(_letterAt(i))
                Next
                If used.Count > 0 Then result.Add(New TextFragment(Page, m.Value, used, Me))
            Next
            Return result
        End Function
    End Class

    Partial Public Class TextSearchOptions
        Public Sub New(isRegularExpressionUsed As Boolean)
            Me.IsRegularExpressionUsed = isRegularExpressionUsed
        End Sub
        Public Property IsRegularExpressionUsed As Boolean
    End Class

    ''' <summary>Finds the phrase on pages, or takes every run of text when there is no phrase.</summary>
    Partial Public Class TextFragmentAbsorber
        Public Sub New()
        End Sub
        Public Sub New(phrase As String)
            Me.Phrase = phrase
        End Sub
        Public Sub New(phrase As String, textSearchOptions As TextSearchOptions)
            Me.Phrase = phrase : Me.TextSearchOptions = textSearchOptions
        End Sub
        Public Property Phrase As String
        Public Property TextSearchOptions As TextSearchOptions
        Public ReadOnly Property TextFragments As New TextFragmentCollection
        Public Sub Visit(page As Page)
            Dim text As New PageText(page)
            If String.IsNullOrEmpty(Phrase) Then
                TextFragments.AddRange(text.Fragments)
            Else
                TextFragments.AddRange(text.Find(Phrase, TextSearchOptions IsNot Nothing AndAlso TextSearchOptions.IsRegularExpressionUsed))
            End If
        End Sub
        Public Sub Visit(pdf As Document)
            For Each page As Page In pdf.Pages
                Visit(page)
            Next
        End Sub
    End Class

    Partial Public Class MarkupParagraph
        Public ReadOnly Property Lines As New List(Of List(Of TextFragment))
    End Class

    Partial Public Class MarkupSection
        Public ReadOnly Property Paragraphs As New List(Of MarkupParagraph)
    End Class

    Partial Public Class PageMarkup
        Public ReadOnly Property Sections As New List(Of MarkupSection)
        Public ReadOnly Property TextFragments As New TextFragmentCollection
    End Class

    ''' <summary>A page's text as one section of paragraphs; a paragraph ends where the gap to the next line is wider than a line and a half.</summary>
    Partial Public Class ParagraphAbsorber
        Public ReadOnly Property PageMarkups As New List(Of PageMarkup)
        Public Sub Visit(page As Page)
            Dim text As New PageText(page)
            Dim markup As New PageMarkup()
            Dim section As New MarkupSection()
            markup.Sections.Add(section)
            Dim previousY As Double = Double.NaN
            For Each line As List(Of TextFragment) In text.Lines
                Dim y As Double = line(0).Position.YIndent
                If section.Paragraphs.Count = 0 OrElse previousY - y > 1.5 * Math.Max(1, line(0).TextState.FontSize) Then section.Paragraphs.Add(New MarkupParagraph())
                section.Paragraphs.Last().Lines.Add(line)
                markup.TextFragments.AddRange(line)
                previousY = y
            Next
            PageMarkups.Add(markup)
        End Sub
        Public Sub Visit(pdf As Document)
            For Each page As Page In pdf.Pages
                Visit(page)
            Next
        End Sub
    End Class

    Partial Public Class AbsorbedCell
        Public ReadOnly Property TextFragments As New TextFragmentCollection
    End Class

    Partial Public Class AbsorbedRow
        Public ReadOnly Property CellList As New List(Of AbsorbedCell)
    End Class

    Partial Public Class AbsorbedTable
        Public ReadOnly Property RowList As New List(Of AbsorbedRow)
    End Class

    ''' <summary>Tables as runs of consecutive lines with two or more separate runs of text; each run is a cell.</summary>
    Partial Public Class TableAbsorber
        Public ReadOnly Property TableList As New List(Of AbsorbedTable)
        Public Sub Visit(page As Page)
            Dim table As AbsorbedTable = Nothing
            For Each line As List(Of TextFragment) In New PageText(page).Lines
                If line.Count < 2 Then
                    table = Nothing
                    Continue For
                End If
                If table Is Nothing Then
                    table = New AbsorbedTable()
                    TableList.Add(table)
                End If
                Dim row As New AbsorbedRow()
                For Each fragment As TextFragment In line
                    Dim cell As New AbsorbedCell()
                    cell.TextFragments.Add(fragment)
                    row.CellList.Add(cell)
                Next
                table.RowList.Add(row)
            Next
        End Sub
    End Class
End Namespace
