' Stand-in for Aspose.Pdf (a paid library that can't be had): the vector shapes the parts draw on a page.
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
    End Class
End Namespace
