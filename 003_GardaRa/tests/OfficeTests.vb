Imports System.Diagnostics
Imports System.Linq

' Word, Excel and PowerPoint files made once by LibreOffice from flat XML: a docx of two Letter landscape pages
' (792 x 612 pt), a one-page PDF of that size, a pptx of three slides (LibreOffice's 28 x 15.75 cm, 794 x 447 pt)
' and an xlsx whose first sheet prints on one A4 page and whose second, Letter landscape, on four.
Public Class OfficeFiles
    Implements IDisposable
    ''' <summary>
    ''' The folder is only named here; the constructor creates it. xUnit builds this fixture once
    ''' for OfficeTests and disposes it after the last test, so every test reads the same converted
    ''' files.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "garda-office-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Folder)
        ' Ns holds the namespace declarations shared by all four flat documents.
        Const Ns As String = "xmlns:office=""urn:oasis:names:tc:opendocument:xmlns:office:1.0"" xmlns:style=""urn:oasis:names:tc:opendocument:xmlns:style:1.0"" xmlns:fo=""urn:oasis:names:tc:opendocument:xmlns:xsl-fo-compatible:1.0"" xmlns:text=""urn:oasis:names:tc:opendocument:xmlns:text:1.0"" xmlns:table=""urn:oasis:names:tc:opendocument:xmlns:table:1.0"" xmlns:draw=""urn:oasis:names:tc:opendocument:xmlns:drawing:1.0"" xmlns:svg=""urn:oasis:names:tc:opendocument:xmlns:svg-compatible:1.0"" office:version=""1.2"""
        ' Letter opens office:automatic-styles without closing it. Each document built from it
        ' must add its own styles and then close the element.
        Const Letter As String = "<office:automatic-styles><style:page-layout style:name=""L""><style:page-layout-properties fo:page-width=""11in"" fo:page-height=""8.5in""/></style:page-layout>"
        ' Only the "Standard" master uses layout L, which is 11in × 8.5in, or 792 × 612 points at
        ' 72 per inch.
        Const Masters As String = "<office:master-styles><style:master-page style:name=""Default""/><style:master-page style:name=""Standard"" style:page-layout-name=""L""/></office:master-styles>"
        Write("letter.fodt", "<office:document " & Ns & " office:mimetype=""application/vnd.oasis.opendocument.text"">" & Letter &
              "<style:style style:name=""B"" style:family=""paragraph""><style:paragraph-properties fo:break-before=""page""/></style:style></office:automatic-styles>" & Masters &
              "<office:body><office:text><text:p>one</text:p><text:p text:style-name=""B"">two</text:p></office:text></office:body></office:document>")
        Write("one.fodt", "<office:document " & Ns & " office:mimetype=""application/vnd.oasis.opendocument.text"">" & Letter & "</office:automatic-styles>" & Masters &
              "<office:body><office:text><text:p>one</text:p></office:text></office:body></office:document>")
        Write("three.fodp", "<office:document " & Ns & " office:mimetype=""application/vnd.oasis.opendocument.presentation""><office:body><office:presentation>" &
              String.Concat(Enumerable.Range(1, 3).Select(Function(i) "<draw:page draw:name=""p" & i & """><draw:frame svg:x=""2cm"" svg:y=""2cm"" svg:width=""9cm"" svg:height=""2cm""><draw:text-box><text:p>" & i & "</text:p></draw:text-box></draw:frame></draw:page>")) &
              "</office:presentation></office:body></office:document>")
        Write("two.fods", "<office:document " & Ns & " office:mimetype=""application/vnd.oasis.opendocument.spreadsheet"">" & Letter &
              "<style:style style:name=""T"" style:family=""table"" style:master-page-name=""Standard""/></office:automatic-styles>" & Masters & "<office:body><office:spreadsheet>" &
              "<table:table table:name=""First"">" & Rows("a", 5) & "</table:table><table:table table:name=""Second"" table:style-name=""T"">" & Rows("b", 120) & "</table:table>" &
              "</office:spreadsheet></office:body></office:document>")
        ' Each conversion writes into Folder under the source name with the new extension:
        ' letter.docx, one.pdf, three.pptx and two.xlsx. The tests read these names.
        Convert("docx", "letter.fodt")
        Convert("pdf", "one.fodt")
        Convert("pptx", "three.fodp")
        Convert("xlsx", "two.fods")
    End Sub

    Public Function FilePath(name As String) As String
        Return Path.Combine(Folder, name)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

    Private Sub Write(name As String, xml As String)
        File.WriteAllText(FilePath(name), "<?xml version=""1.0"" encoding=""UTF-8""?>" & xml)
    End Sub

    Private Shared Function Rows(prefix As String, count As Integer) As String
        ' Each row holds one cell with prefix and number, so Rows("a", 5) yields a1..a5. The text
        ' export below expects exactly these lines.
        Return String.Concat(Enumerable.Range(1, count).Select(Function(i) "<table:table-row><table:table-cell><text:p>" & prefix & i & "</text:p></table:table-cell></table:table-row>"))
    End Function

    Private Sub Convert(ext As String, name As String)
        ' The user profile is placed inside Folder, so the conversion does not use another profile
        ' and Dispose deletes it. Standard output is read to its end before waiting, so a full
        ' pipe cannot stall the process.
        Using p As Process = Process.Start(New ProcessStartInfo("soffice", "-env:UserInstallation=file://" & Folder & "/profile --headless --convert-to " & ext & " --outdir " & Folder & " " & FilePath(name)) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
        End Using
    End Sub
End Class

Public Class OfficeTests
    Implements IClassFixture(Of OfficeFiles)
    Private ReadOnly Files As OfficeFiles
    Private ReadOnly Tk As New GardaRa.EvsaRexToolKits()

    Public Sub New(files As OfficeFiles)
        Me.Files = files
    End Sub

    <Fact>
    Public Sub GetWordPagesCountsTheLaidOutPages()
        Assert.Equal(2, Tk.GetWordPages(Files.FilePath("letter.docx")))
    End Sub

    <Fact>
    Public Sub GetPPTPagesCountsTheSlides()
        Assert.Equal(3, Tk.GetPPTPages(Files.FilePath("three.pptx")))
    End Sub

    ' A one-page PDF is measured through Aspose.Words, whose pages count from 0.
    <Fact>
    Public Sub GetPDFPagesMeasuresAOnePagePdf()
        Dim w, h As Integer
        Assert.Equal(1, Tk.GetPDFPages(Files.FilePath("one.pdf"), w, h))
        ' 11in × 72 = 792 and 8.5in × 72 = 612.
        Assert.Equal({792, 612}, {w, h})
    End Sub

    ' The caller's PageIndex counts from 1: the last page of a Word file.
    <Fact>
    Public Sub GetFileWidHeightPagesMeasuresAWordPage()
        Dim w, h, n As Integer
        Tk.GetFileWidHeightPages(Files.FilePath("letter.docx"), w, h, 2, n)
        ' n receives the document's page count, 2, and w and h the Letter landscape size of page
        ' 2.
        Assert.Equal({2, 792, 612}, {n, w, h})
    End Sub

    ' In a workbook PageIndex is the sheet, counted from 1; a negative one sums all sheets' pages. Sizes are pixels at 96 dpi.
    <Fact>
    Public Sub GetFileWidHeightPagesMeasuresASheetOrAllSheets()
        Dim w, h, n As Integer
        Tk.GetFileWidHeightPages(Files.FilePath("two.xlsx"), w, h, 1, n)
        ' A4 at 96 dpi: 210 mm / 25.4 × 96 ≈ 793.7, giving 794, and 297 mm gives ≈ 1122.5, rounded
        ' to 1123.
        Assert.Equal({1, 794, 1123}, {n, w, h})
        ' n is zeroed so the 5 checked next does not include the 1 left by the call before.
        n = 0
        Tk.GetFileWidHeightPages(Files.FilePath("two.xlsx"), w, h, -1, n)
        ' The first sheet's 1 page plus the second's 4 gives 5. 1056 × 816 is 11in × 96 by 8.5in ×
        ' 96, the Letter landscape size.
        Assert.Equal({5, 1056, 816}, {n, w, h})
    End Sub

    <Fact>
    Public Sub GetFileWidHeightPagesMeasuresASlide()
        Dim w, h, n As Integer
        Tk.GetFileWidHeightPages(Files.FilePath("three.pptx"), w, h, 1, n)
        ' 28 cm / 2.54 × 72 ≈ 793.7 gives 794, and 15.75 cm gives ≈ 446.5, rounded to 447.
        Assert.Equal({3, 794, 447}, {n, w, h})
    End Sub

    ' The Load* members load the document although the licence is refused.
    <Fact>
    Public Sub LoadWordDocumentLoadsWithoutALicence()
        ' No file of that licence name exists in the fixture folder.
        Assert.Equal(2, Tk.LoadWordDocument(Files.FilePath("letter.docx"), "Aspose.Total.lic").PageCount)
    End Sub

    <Fact>
    Public Sub LoadExelWorkBookLoadsWithoutALicence()
        ' The workbook has two sheets, "First" and "Second".
        Assert.Equal(2, Tk.LoadExelWorkBook(Files.FilePath("two.xlsx"), "Aspose.Total.lic").Worksheets.Count())
    End Sub

    <Fact>
    Public Sub LoadPresentationLoadsWithoutALicence()
        Assert.Equal(3, Tk.LoadPresentation(Files.FilePath("three.pptx"), "Aspose.Total.lic").Slides.Count)
        ' A file that does not open gives Nothing, not the presentation loaded before.
        Assert.Null(Tk.LoadPresentation(Files.FilePath("none.pptx"), "Aspose.Total.lic"))
    End Sub

    ' Each of the four formats is written and read back: the first sheet as text, and all five pages otherwise.
    <Fact>
    Public Sub SaveExcelAsWritesEachFormat()
        Dim w, h, n As Integer
        For Each ext In {"txt", "pdf", "xls", "xlsx"}
            Dim saved As String = Files.FilePath("saved." & ext)
            Assert.True(Tk.SaveExcelAs(Files.FilePath("two.xlsx"), saved, Files.Folder, "Aspose.Total.lic", True, ext))
            If ext = "txt" Then
                ' The text export holds only the first sheet's five rows.
                Assert.Equal({"a1", "a2", "a3", "a4", "a5"}, File.ReadAllLines(saved))
            Else
                n = 0
                ' For a PDF, index 1 picks a page and n is the total page count. For workbooks, -1
                ' sums the sheets, 1 + 4.
                Tk.GetFileWidHeightPages(saved, w, h, If(ext = "pdf", 1, -1), n)
                Assert.Equal(5, n)
            End If
        Next
    End Sub
End Class
