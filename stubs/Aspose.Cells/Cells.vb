' Stand-in for Aspose.Cells (a paid library that can't be had): only the types and members the parts call; Debian's LibreOffice reads, lays out and converts the workbooks.
Imports System.Drawing
Imports System.IO.Compression
Imports System.Text.RegularExpressions

Namespace Global.Aspose.Cells
    Public Class License
        Public Sub SetLicense(licenseName As String)
            Throw New InvalidOperationException("No licence for Aspose.Cells: the stand-in runs only as a trial.")
        End Sub
    End Class

    Public Enum SaveFormat
        TabDelimited
        Pdf
        Excel97To2003
        Xlsx
    End Enum

    Partial Public Class LoadOptions
        Public Property Password As String
    End Class

    ''' <summary>An xls, xlsx or other Calc workbook, held as the xlsx that LibreOffice writes of it.</summary>
    Partial Public Class Workbook
        Implements IDisposable
        ' The xlsx copy that LibreOffice wrote; every save and layout starts from it.
        Friend ReadOnly Xlsx As String

        Public Sub New(fileName As String)
            Me.New(fileName, New LoadOptions())
        End Sub

        ''' <summary>Opens the workbook; a file that is encrypted opens only with its password (Debian's msoffcrypto-tool decrypts it).</summary>
        Public Sub New(fileName As String, options As LoadOptions)
            Dim source As String = LibreOffice.CopyIn(fileName, "book")
            If Not String.IsNullOrEmpty(options?.Password) Then
                Dim decrypted As String = Path.Combine(Path.GetDirectoryName(source), "decrypted" & Path.GetExtension(source))
                LibreOffice.Run("msoffcrypto-tool", "-p """ & options.Password.Replace("""", "\""") & """ """ & source & """ """ & decrypted & """", 60000)
                If File.Exists(decrypted) AndAlso New FileInfo(decrypted).Length > 0 Then source = decrypted
            End If
            ' An encrypted file without its right password cannot be loaded and throws here.
            Try
                Xlsx = LibreOffice.Convert(source, "xlsx:Calc MS Excel 2007 XML")
            Finally
                Directory.Delete(Path.GetDirectoryName(source), True)
            End Try
            Dim sheets As New List(Of Worksheet)
            Using zip As ZipArchive = ZipFile.OpenRead(Xlsx)
                Dim names As MatchCollection = Regex.Matches(ReadEntry(zip, "xl/workbook.xml"), "<sheet\s")
                For i As Integer = 0 To names.Count - 1
                    Dim scale As Match = Regex.Match(ReadEntry(zip, SheetPart(i)), "<pageSetup[^>]*\sscale=""(\d+)""")
                    sheets.Add(New Worksheet(Me, i, If(scale.Success, CInt(scale.Groups(1).Value), 100)))
                Next
            End Using
            Worksheets = New WorksheetCollection(sheets)
        End Sub

        Public ReadOnly Property Worksheets As WorksheetCollection

        Public Sub Save(fileName As String, format As SaveFormat)
            Dim written As String
            Select Case format
                Case SaveFormat.Xlsx
                    written = Xlsx
                Case SaveFormat.Excel97To2003
                    written = LibreOffice.Convert(Xlsx, "xls:MS Excel 97")
                Case SaveFormat.Pdf
                    written = LibreOffice.Convert(Xlsx, "pdf:calc_pdf_Export")
                Case Else
                    ' The first sheet's cells, tab between fields, text as UTF-8.
                    written = LibreOffice.Convert(Xlsx, "txt:Text - txt - csv (StarCalc):9,34,76")
            End Select
            File.Copy(written, fileName, True)
            If written IsNot Xlsx Then Directory.Delete(Path.GetDirectoryName(written), True)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Directory.Exists(Path.GetDirectoryName(Xlsx)) Then Directory.Delete(Path.GetDirectoryName(Xlsx), True)
        End Sub

        ' LibreOffice writes the sheets' parts in sheet order.
        Friend Shared Function SheetPart(index As Integer) As String
            Return "xl/worksheets/sheet" & (index + 1) & ".xml"
        End Function

        Friend Shared Function ReadEntry(zip As ZipArchive, name As String) As String
            Using reader As New StreamReader(zip.GetEntry(name).Open())
                Return reader.ReadToEnd()
            End Using
        End Function
    End Class

    Partial Public Class WorksheetCollection
        Implements IEnumerable(Of Worksheet)
        Private ReadOnly Sheets As List(Of Worksheet)
        Friend Sub New(sheets As List(Of Worksheet))
            Me.Sheets = sheets
        End Sub
        ''' <summary>The sheet at index, counted from 0.</summary>
        Default Public ReadOnly Property Item(index As Integer) As Worksheet
            Get
                Return Sheets(index)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of Worksheet) Implements IEnumerable(Of Worksheet).GetEnumerator
            Return Sheets.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return Sheets.GetEnumerator()
        End Function
    End Class

    Partial Public Class Worksheet
        Friend ReadOnly Book As Workbook
        Friend ReadOnly Index As Integer
        Friend Sub New(book As Workbook, index As Integer, zoom As Integer)
            Me.Book = book
            Me.Index = index
            PageSetup = New PageSetup(zoom)
        End Sub
        Public ReadOnly Property PageSetup As PageSetup
    End Class

    Partial Public Class PageSetup
        Private ZoomValue As Integer
        ' Set once Zoom is given: the sheet is then printed at that scale instead of fitted to pages.
        Friend ZoomGiven As Boolean
        Friend Sub New(zoom As Integer)
            ZoomValue = zoom
        End Sub
        ''' <summary>The print scale in percent.</summary>
        Public Property Zoom As Integer
            Get
                Return ZoomValue
            End Get
            Set(value As Integer)
                ZoomValue = value
                ZoomGiven = True
            End Set
        End Property
    End Class
End Namespace

Namespace Global.Aspose.Cells.Rendering
    Partial Public Class ImageOrPrintOptions
    End Class

    ''' <summary>The printed pages of one sheet, as LibreOffice lays them out with the other sheets hidden.</summary>
    Partial Public Class SheetRender
        ' Page images are measured at 96 pixels an inch.
        Private Const Dpi As Single = 96
        Private ReadOnly Pages As New List(Of SizeF)

        Public Sub New(sheet As Worksheet, options As ImageOrPrintOptions)
            Dim copy As String = Path.Combine(LibreOffice.NewWorkFolder(), "sheet.xlsx")
            File.Copy(sheet.Book.Xlsx, copy)
            Using zip As ZipArchive = ZipFile.Open(copy, ZipArchiveMode.Update)
                Dim n As Integer = -1
                Dim book As String = Regex.Replace(Workbook.ReadEntry(zip, "xl/workbook.xml"), "<sheet\s[^>]*>",
                    Function(m)
                        n += 1
                        Dim tag As String = Regex.Replace(m.Value, "\sstate=""\w+""", "")
                        Return If(n = sheet.Index, tag, tag.Replace("<sheet ", "<sheet state=""hidden"" "))
                    End Function)
                book = Regex.Replace(book, "activeTab=""\d+""", "activeTab=""" & sheet.Index & """")
                WriteEntry(zip, "xl/workbook.xml", book)
                If sheet.PageSetup.ZoomGiven Then
                    Dim part As String = Workbook.SheetPart(sheet.Index)
                    Dim xml As String = Workbook.ReadEntry(zip, part).Replace("fitToPage=""true""", "fitToPage=""false""")
                    WriteEntry(zip, part, Regex.Replace(xml, "(<pageSetup[^>]*\sscale="")\d+", "${1}" & sheet.PageSetup.Zoom))
                End If
            End Using
            ' A sheet with nothing to print gives no PDF and no pages.
            Dim pdf As String = Nothing
            Try
                pdf = LibreOffice.Convert(copy, "pdf:calc_pdf_Export")
            Catch ex As IOException
            End Try
            If pdf IsNot Nothing Then
                Pages = LibreOffice.PdfPageSizes(pdf)
                Directory.Delete(Path.GetDirectoryName(pdf), True)
            End If
            Directory.Delete(Path.GetDirectoryName(copy), True)
        End Sub

        Public ReadOnly Property PageCount As Integer
            Get
                Return Pages.Count
            End Get
        End Property

        ''' <summary>The size in pixels (96 an inch) of a page; pageIndex counts from 0.</summary>
        Public Function GetPageSize(pageIndex As Integer) As Size
            If pageIndex < 0 OrElse pageIndex >= Pages.Count Then Throw New ArgumentOutOfRangeException(NameOf(pageIndex), pageIndex, "The sheet has " & Pages.Count & " pages.")
            Return New Size(CInt(Math.Round(Pages(pageIndex).Width * Dpi / 72)), CInt(Math.Round(Pages(pageIndex).Height * Dpi / 72)))
        End Function

        Private Shared Sub WriteEntry(zip As ZipArchive, name As String, text As String)
            zip.GetEntry(name).Delete()
            Using writer As New StreamWriter(zip.CreateEntry(name).Open(), New System.Text.UTF8Encoding(False))
                writer.Write(text)
            End Using
        End Sub
    End Class
End Namespace
