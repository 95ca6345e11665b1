' Stand-in for Aspose.Pdf (a paid library that can't be had): the Facades classes, handed on to PDFsharp, pdftoppm and LibTiff.NET.
Imports BitMiracle.LibTiff.Classic
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

Namespace Global.Aspose.Pdf.Facades
    Partial Public Class PdfFileEditor
        ' Writes pages startPage..endPage (1-based) of inputFile into outputFile; a range outside the document raises.
        Public Function Extract(inputFile As String, startPage As Integer, endPage As Integer, outputFile As String) As Boolean
            Dim source As PdfDocument = PdfReader.Open(New MemoryStream(File.ReadAllBytes(inputFile)), PdfDocumentOpenMode.Import)
            If startPage < 1 OrElse endPage > source.PageCount OrElse startPage > endPage Then
                Throw New ArgumentOutOfRangeException(NameOf(endPage), "Pages " & startPage & "-" & endPage & " are not in 1-" & source.PageCount & ".")
            End If
            Dim target As New PdfDocument()
            For i As Integer = startPage To endPage
                target.AddPage(source.Pages(i - 1))
            Next
            target.Save(outputFile)
            Return True
        End Function
    End Class

    Partial Public Class PdfExtractor
    End Class

    Partial Public Class StampInfo
        Public Property StampId As Integer
        Public Property Text As String
        Public Property Rectangle As Rectangle
    End Class

    ' Finds and deletes the stamps this stand-in drew: each is a content stream of its page, marked with its id, text and box.
    Partial Public Class PdfContentEditor
        Implements IDisposable
        Friend Const StampKey As String = "/StampInfo"
        Private _doc As Document

        Public Sub BindPdf(srcDoc As Document)
            _doc = srcDoc
        End Sub
        Public Sub BindPdf(srcFile As String)
            _doc = New Document(srcFile)
        End Sub

        ' The stamp marks of a page's content streams, by their place in /Contents.
        Friend Shared Function Marks(pp As PdfPage) As List(Of KeyValuePair(Of Integer, PdfDictionary))
            Dim result As New List(Of KeyValuePair(Of Integer, PdfDictionary))
            For i As Integer = 0 To pp.Contents.Elements.Count - 1
                Dim stream As PdfDictionary = TryCast(pp.Contents.Elements.GetObject(i), PdfDictionary)
                Dim info As PdfDictionary = If(stream Is Nothing, Nothing, TryCast(stream.Elements.GetObject(StampKey), PdfDictionary))
                If info IsNot Nothing Then result.Add(New KeyValuePair(Of Integer, PdfDictionary)(i, info))
            Next
            Return result
        End Function

        Friend Shared Function NextStampId(pdf As PdfDocument) As Integer
            Dim last As Integer = 0
            For Each pp As PdfPage In pdf.Pages
                For Each m In Marks(pp)
                    last = Math.Max(last, m.Value.Elements.GetInteger("/Id"))
                Next
            Next
            Return last + 1
        End Function

        Public Function GetStamps(pageNumber As Integer) As StampInfo()
            Dim result As New List(Of StampInfo)
            For Each m In Marks(_doc.Pages(pageNumber).PdfPage)
                Dim r As PdfRectangle = m.Value.Elements.GetRectangle("/Rect")
                result.Add(New StampInfo With {.StampId = m.Value.Elements.GetInteger("/Id"), .Text = m.Value.Elements.GetString("/Text"),
                                               .Rectangle = New Rectangle(r.X1, r.Y1, r.X2, r.Y2)})
            Next
            Return result.ToArray()
        End Function

        ' Deletes the stamps with this id from every page. A stamp's stream is emptied but for the q and Q that PDFsharp put
        ' around earlier content, so the page's graphics states stay balanced, and a space (PDFsharp writes an empty stream
        ' as a broken flate stream).
        Public Sub DeleteStampById(stampId As Integer)
            Dim pdf As PdfDocument = _doc.Live()
            For Each pp As PdfPage In pdf.Pages
                For Each m In Marks(pp)
                    If m.Value.Elements.GetInteger("/Id") <> stampId Then Continue For
                    Dim stream As PdfDictionary = CType(pp.Contents.Elements.GetObject(m.Key), PdfDictionary)
                    Dim ops As String = System.Text.Encoding.ASCII.GetString(stream.Stream.UnfilteredValue)
                    Dim balance As Integer = System.Text.RegularExpressions.Regex.Matches(ops, "(?<![^\s])q(?![^\s])").Count -
                                             System.Text.RegularExpressions.Regex.Matches(ops, "(?<![^\s])Q(?![^\s])").Count
                    stream.Elements.Remove("/Filter")
                    stream.Elements.Remove(StampKey)
                    stream.Stream.Value = System.Text.Encoding.ASCII.GetBytes(String.Concat(Enumerable.Repeat(If(balance > 0, "q ", "Q "), Math.Abs(balance))) & " ")
                Next
            Next
        End Sub

        Public Sub Save(destFile As String)
            _doc.Save(destFile)
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ' Prints through CUPS: the document goes to lp with the printer, copies and page range of the settings.
    Partial Public Class PdfViewer
        Implements IDisposable
        Private _doc As Document
        Public Property AutoResize As Boolean
        Public Sub BindPdf(srcDoc As Document)
            _doc = srcDoc
        End Sub
        Public Sub BindPdf(srcFile As String)
            _doc = New Document(srcFile)
        End Sub
        Public Sub PrintDocumentWithSettings(printerSettings As System.Drawing.Printing.PrinterSettings)
            PrintDocumentWithSettings(Nothing, printerSettings)
        End Sub
        Public Sub PrintDocumentWithSettings(pageSettings As System.Drawing.Printing.PageSettings, printerSettings As System.Drawing.Printing.PrinterSettings)
            ' The pageSettings argument is never read in this stub, whereas Aspose.Pdf's PdfViewer
            ' applies the page settings it is given when printing.
            Dim args As String = ""
            If Not String.IsNullOrEmpty(printerSettings.PrinterName) Then args &= " -d " & Quote(printerSettings.PrinterName)
            args &= " -n " & Math.Max(1, CInt(printerSettings.Copies))
            If printerSettings.PrintRange = System.Drawing.Printing.PrintRange.SomePages Then args &= " -P " & printerSettings.FromPage & "-" & printerSettings.ToPage
            If AutoResize Then args &= " -o fit-to-page"
            Dim dir As String = NewTempDir()
            Try
                Dim file As String = Path.Combine(dir, "print.pdf")
                System.IO.File.WriteAllBytes(file, _doc.Snapshot())
                Run("lp", args & " " & Quote(file))
            Finally
                Directory.Delete(dir, True)
            End Try
        End Sub
        Public Sub Close()
            _doc = Nothing
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    ' Renders pages StartPage..EndPage (1-based; 0 means the first or the last page) with pdftoppm, and
    ' writes them as one multi-page TIFF.
    Partial Public Class PdfConverter
        Implements IDisposable
        Private _doc As Document
        Private ReadOnly _pages As New List(Of Byte())   ' each page as a binary PPM (P6)
        ''' <summary>
        ''' Password is stored but never read in this stub, which converts the bound document as it
        ''' stands, whereas Aspose.Pdf's PdfConverter uses it to open a protected source document.
        ''' </summary>
        Public Property Password As String
        Public Property StartPage As Integer
        Public Property EndPage As Integer
        Public Property Resolution As Integer = 150
        Public Sub BindPdf(srcDoc As Document)
            _doc = srcDoc
        End Sub
        Public Sub BindPdf(srcFile As String)
            _doc = New Document(srcFile)
        End Sub
        Public Sub DoConvert()
            _pages.Clear()
            Dim first As Integer = If(StartPage < 1, 1, StartPage)
            Dim last As Integer = If(EndPage < 1 OrElse EndPage > _doc.Pages.Count, _doc.Pages.Count, EndPage)
            Dim pdf As Byte() = _doc.Snapshot()
            For i As Integer = first To last
                _pages.Add(RenderPage(pdf, i, "-r " & Resolution))
            Next
        End Sub
        ' None, LZW and RLE (PackBits) keep the colours; CCITT3 and CCITT4 are black and white.
        Public Sub SaveAsTIFF(outputFile As String, compressionType As Devices.CompressionType)
            If _pages.Count = 0 Then DoConvert()
            Dim bilevel As Boolean = compressionType = Devices.CompressionType.CCITT3 OrElse compressionType = Devices.CompressionType.CCITT4
            Using tif As Tiff = Tiff.Open(outputFile, "w")
                If tif Is Nothing Then Throw New IOException("Cannot write " & outputFile)
                For n As Integer = 0 To _pages.Count - 1
                    Dim w, h As Integer
                    Dim rgb As Byte() = ReadPpm(_pages(n), w, h)
                    tif.SetField(TiffTag.IMAGEWIDTH, w)
                    tif.SetField(TiffTag.IMAGELENGTH, h)
                    tif.SetField(TiffTag.XRESOLUTION, CSng(Resolution))
                    tif.SetField(TiffTag.YRESOLUTION, CSng(Resolution))
                    tif.SetField(TiffTag.RESOLUTIONUNIT, ResUnit.INCH)
                    tif.SetField(TiffTag.SUBFILETYPE, FileType.PAGE)
                    tif.SetField(TiffTag.PAGENUMBER, n, _pages.Count)
                    tif.SetField(TiffTag.PLANARCONFIG, PlanarConfig.CONTIG)
                    tif.SetField(TiffTag.ROWSPERSTRIP, h)
                    If bilevel Then
                        tif.SetField(TiffTag.BITSPERSAMPLE, 1)
                        tif.SetField(TiffTag.SAMPLESPERPIXEL, 1)
                        tif.SetField(TiffTag.PHOTOMETRIC, Photometric.MINISWHITE)
                        tif.SetField(TiffTag.COMPRESSION, If(compressionType = Devices.CompressionType.CCITT3, Compression.CCITTFAX3, Compression.CCITTFAX4))
                        Dim line((w + 7) \ 8 - 1) As Byte
                        For y As Integer = 0 To h - 1
                            Array.Clear(line, 0, line.Length)
                            For x As Integer = 0 To w - 1
                                Dim k As Integer = (y * w + x) * 3
                                If CInt(rgb(k)) * 299 + CInt(rgb(k + 1)) * 587 + CInt(rgb(k + 2)) * 114 < 128000 Then line(x \ 8) = line(x \ 8) Or CByte(&H80 >> (x Mod 8))
                            Next
                            tif.WriteScanline(line, y)
                        Next
                    Else
                        tif.SetField(TiffTag.BITSPERSAMPLE, 8)
                        tif.SetField(TiffTag.SAMPLESPERPIXEL, 3)
                        tif.SetField(TiffTag.PHOTOMETRIC, Photometric.RGB)
                        Select Case compressionType
                            Case Devices.CompressionType.LZW : tif.SetField(TiffTag.COMPRESSION, Compression.LZW)
                            Case Devices.CompressionType.RLE : tif.SetField(TiffTag.COMPRESSION, Compression.PACKBITS)
                            Case Else : tif.SetField(TiffTag.COMPRESSION, Compression.NONE)
                        End Select
                        Dim line(w * 3 - 1) As Byte
                        For y As Integer = 0 To h - 1
                            Buffer.BlockCopy(rgb, y * w * 3, line, 0, line.Length)
                            tif.WriteScanline(line, y)
                        Next
                    End If
                    tif.WriteDirectory()
                Next
            End Using
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
