' Stand-in for Aspose.Words (a paid library that can't be had): only the types and members the parts call; Debian's LibreOffice lays out and converts the documents.
Imports System.Drawing
Imports System.Globalization
Imports System.Text

Namespace Global.Aspose.Words
    Public Class License
        Public Sub SetLicense(licenseName As String)
            Throw New InvalidOperationException("No licence for Aspose.Words: the stand-in runs only as a trial.")
        End Sub
    End Class

    ''' <summary>A doc, docx, txt (read as UTF-8) or other Writer document, or a PDF, with its pages as LibreOffice lays them out.</summary>
    Partial Public Class Document
        ' A copy of the loaded file, and the PDF that LibreOffice made of it (the copy itself for a PDF).
        Private ReadOnly Source As String
        Private ReadOnly Pdf As String
        Private ReadOnly Pages As List(Of SizeF)

        Public Sub New(fileName As String)
            Source = LibreOffice.CopyIn(fileName, "document")
            If IsPdf Then
                Pdf = Source
            Else
                Pdf = LibreOffice.Convert(Source, "pdf:writer_pdf_Export", TextFilter)
            End If
            Pages = LibreOffice.PdfPageSizes(Pdf)
        End Sub

        Private ReadOnly Property IsPdf As Boolean
            Get
                Return Path.GetExtension(Source) = ".pdf"
            End Get
        End Property

        ' How LibreOffice reads the source: plain text as UTF-8, others by their content.
        Private ReadOnly Property TextFilter As String
            Get
                If Path.GetExtension(Source) = ".txt" Then Return "Text (encoded):UTF8"
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property PageCount As Integer
            Get
                Return Pages.Count
            End Get
        End Property

        ''' <summary>The size of a page; pageIndex counts from 0.</summary>
        Public Function GetPageInfo(pageIndex As Integer) As Rendering.PageInfo
            If pageIndex < 0 OrElse pageIndex >= Pages.Count Then Throw New ArgumentOutOfRangeException(NameOf(pageIndex), pageIndex, "The document has " & Pages.Count & " pages.")
            Return New Rendering.PageInfo(Pages(pageIndex))
        End Function

        Public Sub Save(fileName As String, format As SaveFormat)
            Dim written As String
            Select Case format
                Case SaveFormat.Pdf
                    written = Pdf
                Case SaveFormat.Docx
                    written = LibreOffice.Convert(WriterSource(), "docx:MS Word 2007 XML", TextFilter)
                Case SaveFormat.Doc
                    written = LibreOffice.Convert(WriterSource(), "doc:MS Word 97", TextFilter)
                Case Else
                    If IsPdf Then
                        ' A PDF's text as pdftotext reads it, a form feed after each page.
                        File.WriteAllText(fileName, PdfText(), New UTF8Encoding(False))
                        Return
                    End If
                    written = LibreOffice.Convert(Source, "txt:Text (encoded):UTF8", TextFilter)
            End Select
            File.Copy(written, fileName, True)
            If written IsNot Pdf Then Directory.Delete(Path.GetDirectoryName(written), True)
        End Sub

        Private Function PdfText() As String
            Return LibreOffice.Run("pdftotext", "-enc UTF-8 " & LibreOffice.Quote(Source) & " -", 120000)
        End Function

        ' What LibreOffice converts from: for a PDF, its text as a Writer document with a page of the same
        ' size for each page and a paragraph for each line; pictures are not carried over.
        Private Function WriterSource() As String
            If Not IsPdf Then Return Source
            Dim texts As String() = PdfText().Split(ChrW(12))
            Dim styles As New StringBuilder(), masters As New StringBuilder(), body As New StringBuilder()
            For i As Integer = 0 To Pages.Count - 1
                styles.AppendFormat(CultureInfo.InvariantCulture, "<style:page-layout style:name=""L{0}""><style:page-layout-properties fo:page-width=""{1}pt"" fo:page-height=""{2}pt"" fo:margin=""36pt""/></style:page-layout>", i, Pages(i).Width, Pages(i).Height)
                styles.AppendFormat("<style:style style:name=""P{0}"" style:family=""paragraph"" style:master-page-name=""M{0}""/>", i)
                masters.AppendFormat("<style:master-page style:name=""M{0}"" style:page-layout-name=""L{0}""/>", i)
                Dim lines As String() = If(i < texts.Length, texts(i), "").TrimEnd(ChrW(10)).Split(ChrW(10))
                For j As Integer = 0 To lines.Length - 1
                    Dim line As String = Security.SecurityElement.Escape(New String(lines(j).Where(Function(c) c >= " "c OrElse c = vbTab).ToArray()))
                    body.Append(If(j = 0, "<text:p text:style-name=""P" & i & """>", "<text:p>")).Append(line).Append("</text:p>")
                Next
            Next
            Dim fodt As String = Path.Combine(Path.GetDirectoryName(Source), "pdftext.fodt")
            File.WriteAllText(fodt, "<?xml version=""1.0"" encoding=""UTF-8""?><office:document xmlns:office=""urn:oasis:names:tc:opendocument:xmlns:office:1.0"" xmlns:style=""urn:oasis:names:tc:opendocument:xmlns:style:1.0"" xmlns:fo=""urn:oasis:names:tc:opendocument:xmlns:xsl-fo-compatible:1.0"" xmlns:text=""urn:oasis:names:tc:opendocument:xmlns:text:1.0"" office:version=""1.2"" office:mimetype=""application/vnd.oasis.opendocument.text"">" &
                "<office:styles><style:default-style style:family=""paragraph""><style:text-properties fo:font-size=""10pt""/></style:default-style></office:styles>" &
                "<office:automatic-styles>" & styles.ToString() & "</office:automatic-styles><office:master-styles>" & masters.ToString() & "</office:master-styles>" &
                "<office:body><office:text>" & body.ToString() & "</office:text></office:body></office:document>", New UTF8Encoding(False))
            Return fodt
        End Function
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
        Friend Sub New(size As SizeF)
            WidthInPoints = size.Width
            HeightInPoints = size.Height
        End Sub
        Public ReadOnly Property WidthInPoints As Single
        Public ReadOnly Property HeightInPoints As Single
    End Class
End Namespace

Namespace Global.Aspose.Words.Replacing
    Public Enum ReplaceAction
        Replace
    End Enum
End Namespace
