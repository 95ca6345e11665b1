' Stand-in for Aspose.Slides (a paid library that can't be had): only the types and members the parts call; Debian's LibreOffice lays out the presentations.
Imports System.Drawing

Namespace Global.Aspose.Slides
    Public Class License
        Public Sub SetLicense(licenseName As String)
            Throw New InvalidOperationException("No licence for Aspose.Slides: the stand-in runs only as a trial.")
        End Sub
    End Class

    ''' <summary>A ppt, pptx or other Impress presentation; its slides are the pages of the PDF that LibreOffice makes of it, hidden slides included.</summary>
    Partial Public Class Presentation
        Public Sub New(fileName As String)
            Dim source As String = LibreOffice.CopyIn(fileName, "presentation")
            Dim pdf As String = LibreOffice.Convert(source, "pdf:impress_pdf_Export:{""ExportHiddenSlides"":{""type"":""boolean"",""value"":""true""}}")
            Dim pages As List(Of SizeF) = LibreOffice.PdfPageSizes(pdf)
            Directory.Delete(Path.GetDirectoryName(pdf), True)
            Directory.Delete(Path.GetDirectoryName(source), True)
            Slides = New SlideCollection(pages.Count)
            SlideSize = New SlideSize(pages(0))
        End Sub
        Public ReadOnly Property Slides As SlideCollection
        Public ReadOnly Property SlideSize As SlideSize
    End Class

    Partial Public Class SlideCollection
        Friend Sub New(count As Integer)
            Me.Count = count
        End Sub
        Public ReadOnly Property Count As Integer
    End Class

    Partial Public Class SlideSize
        Friend Sub New(size As SizeF)
            Me.Size = size
        End Sub
        ' The slide size in points.
        Public ReadOnly Property Size As SizeF
    End Class
End Namespace
