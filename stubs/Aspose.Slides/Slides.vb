' Stand-in for Aspose.Slides (a paid library that can't be had): only the types and members the parts call.
Namespace Global.Aspose.Slides
    Public Class License
        Public Sub SetLicense(licenseName As String)
            Throw New InvalidOperationException("No licence for Aspose.Slides: the stand-in runs only as a trial.")
        End Sub
    End Class

    Partial Public Class Presentation
        Public Sub New(fileName As String)
            Throw New NotImplementedException()
        End Sub
        Public ReadOnly Property Slides As SlideCollection
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public ReadOnly Property SlideSize As SlideSize
            Get
                Throw New NotImplementedException()
            End Get
        End Property
    End Class

    Partial Public Class SlideCollection
        Public Property Count As Integer
    End Class

    Partial Public Class SlideSize
        ' The slide size in points.
        Public Property Size As System.Drawing.SizeF
    End Class
End Namespace
