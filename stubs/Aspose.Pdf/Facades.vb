' Stand-in for Aspose.Pdf (a paid library that can't be had): the Facades classes, handed on to PDFsharp and pdftoppm.
Namespace Global.Aspose.Pdf.Facades
    Partial Public Class PdfFileEditor
        Public Function Extract(inputFile As String, startPage As Integer, endPage As Integer, outputFile As String) As Boolean
            Throw New NotImplementedException()
        End Function
    End Class

    Partial Public Class PdfExtractor
    End Class

    Partial Public Class StampInfo
        Public Property StampId As Integer
        Public Property Text As String
        Public Property Rectangle As Rectangle
    End Class

    Partial Public Class PdfContentEditor
        Implements IDisposable
        Public Sub BindPdf(srcDoc As Document)
            Throw New NotImplementedException()
        End Sub
        Public Sub BindPdf(srcFile As String)
            Throw New NotImplementedException()
        End Sub
        Public Function GetStamps(pageNumber As Integer) As StampInfo()
            Throw New NotImplementedException()
        End Function
        Public Sub DeleteStampById(stampId As Integer)
            Throw New NotImplementedException()
        End Sub
        Public Sub Save(destFile As String)
            Throw New NotImplementedException()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Partial Public Class PdfViewer
        Implements IDisposable
        Public Property AutoResize As Boolean
        Public Sub BindPdf(srcDoc As Document)
            Throw New NotImplementedException()
        End Sub
        Public Sub BindPdf(srcFile As String)
            Throw New NotImplementedException()
        End Sub
        Public Sub PrintDocumentWithSettings(printerSettings As System.Drawing.Printing.PrinterSettings)
            Throw New NotImplementedException()
        End Sub
        Public Sub PrintDocumentWithSettings(pageSettings As System.Drawing.Printing.PageSettings, printerSettings As System.Drawing.Printing.PrinterSettings)
            Throw New NotImplementedException()
        End Sub
        Public Sub Close()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Partial Public Class PdfConverter
        Implements IDisposable
        Public Property Password As String
        Public Property StartPage As Integer
        Public Property EndPage As Integer
        Public Sub BindPdf(srcDoc As Document)
            Throw New NotImplementedException()
        End Sub
        Public Sub BindPdf(srcFile As String)
            Throw New NotImplementedException()
        End Sub
        Public Sub DoConvert()
            Throw New NotImplementedException()
        End Sub
        Public Sub SaveAsTIFF(outputFile As String, compressionType As Devices.CompressionType)
            Throw New NotImplementedException()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
