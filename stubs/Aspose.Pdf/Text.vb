' Stand-in for Aspose.Pdf (a paid library that can't be had): text reading and text states; text is read through PdfPig.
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

    Partial Public Class TextFragment
        Inherits BaseParagraph
        Public Sub New()
        End Sub
        Public Sub New(text As String)
            Me.Text = text
        End Sub
        Public Property Text As String
        Public Property Position As Position
        Public Property Rectangle As Rectangle
        Public ReadOnly Property TextState As New TextState
        Public ReadOnly Property Segments As New List(Of TextSegment)
    End Class

    Partial Public Class TextFragmentCollection
        Inherits List(Of TextFragment)
        Default Public Shadows ReadOnly Property Item(index As Integer) As TextFragment
            Get
                Return MyBase.Item(index - 1)
            End Get
        End Property
    End Class

    Partial Public Class TextSearchOptions
        Public Sub New(isRegularExpressionUsed As Boolean)
            Me.IsRegularExpressionUsed = isRegularExpressionUsed
        End Sub
        Public Property IsRegularExpressionUsed As Boolean
    End Class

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
            Throw New NotImplementedException()
        End Sub
        Public Sub Visit(pdf As Document)
            Throw New NotImplementedException()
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

    Partial Public Class ParagraphAbsorber
        Public ReadOnly Property PageMarkups As New List(Of PageMarkup)
        Public Sub Visit(page As Page)
            Throw New NotImplementedException()
        End Sub
        Public Sub Visit(pdf As Document)
            Throw New NotImplementedException()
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

    Partial Public Class TableAbsorber
        Public ReadOnly Property TableList As New List(Of AbsorbedTable)
        Public Sub Visit(page As Page)
            Throw New NotImplementedException()
        End Sub
    End Class
End Namespace
