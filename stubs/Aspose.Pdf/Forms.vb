' Stand-in for Aspose.Pdf (a paid library that can't be had): the form fields the parts add.
Namespace Global.Aspose.Pdf.Forms
    Partial Public Class DateField
        Public Sub New(page As Page, rect As Rectangle)
            Me.Page = page : Me.Rect = rect
        End Sub
        Public Property Page As Page
        Public Property Rect As Rectangle
        Public Property PartialName As String
        Public Property Value As String
        Public Property Border As Annotations.Border
        Public Property Color As Color
    End Class

    Partial Public Class Form
        Public Sub Add(field As DateField, pageNumber As Integer)
            Throw New NotImplementedException()
        End Sub
    End Class
End Namespace
