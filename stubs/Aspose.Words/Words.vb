' Stand-in for Aspose.Words (a paid library that can't be had): only the types and members the parts call.
Namespace Global.Aspose.Words
    Public Class License
        Public Sub SetLicense(licenseName As String)
            Throw New InvalidOperationException("No licence for Aspose.Words: the stand-in runs only as a trial.")
        End Sub
    End Class

    Partial Public Class Document
        Public Sub New(fileName As String)
            Throw New NotImplementedException()
        End Sub
        Public ReadOnly Property PageCount As Integer
            Get
                Throw New NotImplementedException()
            End Get
        End Property
        Public Function GetPageInfo(pageIndex As Integer) As Rendering.PageInfo
            Throw New NotImplementedException()
        End Function
        Public Sub Save(fileName As String, format As SaveFormat)
            Throw New NotImplementedException()
        End Sub
    End Class

    Public Enum SaveFormat
        Doc
        Docx
        Text
        Pdf
    End Enum
End Namespace

Namespace Global.Aspose.Words.Rendering
    Partial Public Class PageInfo
        Public Property WidthInPoints As Single
        Public Property HeightInPoints As Single
    End Class
End Namespace

Namespace Global.Aspose.Words.Replacing
    Public Enum ReplaceAction
        Replace
    End Enum
End Namespace
