Imports System.IO
Imports System.Reflection
Imports PdfSharp.Pdf

''' <summary>
''' Mode 6 (search) run from the main window as the non-member start makes it: the list is filled as "add files" fills it,
''' Grp6 and GrpDel are set as a user sets them, and the menu's "查找" (MenuOpRun, which runs CmdPdfLook_Click) is clicked;
''' message boxes are answered "no" (the sign-in) or closed. The PDFs are made here with PDFsharp (Helvetica text) and read back with poppler-utils and PDFsharp.
''' </summary>
<Collection("QuaveLin window")>
Public Class SearchJobsTests
    ''' <summary>
    ''' Wraps one main window for the length of a Using block. The constructor opens it in the
    ''' search mode and fills the list. Look types a key, runs the search and returns each row's
    ''' status cell. While the window is open, Clock answers any message box, and Dispose stops
    ''' Clock before the form goes, so a tick never reaches a disposed window.
    ''' </summary>
    Private NotInheritable Class SearchWindow
        Implements IDisposable
        Public ReadOnly Form As New QuaveLin.Form1()
        ''' <summary>
        ''' A WinForms timer ticks on the UI thread, and it keeps ticking while a modal message box
        ''' runs its own loop. That lets Clock_Tick close boxes that a click inside Look opened.
        ''' </summary>
        Private WithEvents Clock As New Timer With {.Interval = 30}

        ''' <summary>
        ''' The folder is written into TOutputDir, mode is the CmbPdfDataMode index (these tests
        ''' pass 0 and 1), and each file becomes one checked grid row.
        ''' </summary>
        Public Sub New(folder As String, mode As Integer, ParamArray files As String())
            Form.Show()
            ' DoEvents lets the shown form finish its load work before the settings below are
            ' made, so that work cannot overwrite them.
            Application.DoEvents()
            ' The clock starts before anything is clicked, because the first click may already
            ' raise the sign-in box.
            Clock.Start()
            Ctl(Of ComboBox)("CmbFunction").SelectedIndex = 6
            Ctl(Of TextBox)("TOutputDir").Text = folder
            For Each f As String In files
                ' The four values fill the same columns the add-files path fills: check mark, bare
                ' name, extension, folder. For example "/tmp/x/a.pdf" gives "√", "a", "pdf",
                ' "/tmp/x". Look later reads column 8 of the same row.
                Ctl(Of DataGridView)("PageGrid").Rows.Add("√", Path.GetFileNameWithoutExtension(f), "pdf", Path.GetDirectoryName(f))
            Next
            Ctl(Of ComboBox)("CmbPdfDataMode").SelectedIndex = mode
            ' All pages is on by default here; the first test turns it off to use the page range
            ' combo instead.
            Ctl(Of CheckBox)("ChPdfSearchAllPage").Checked = True
        End Sub

        Public Function Ctl(Of T As Control)(name As String) As T
            ' Find searches all nested children. Taking element 0 throws when no control has that
            ' name, so a renamed control fails the test at this line.
            Return CType(Form.Controls.Find(name, True)(0), T)
        End Function

        Public Sub Check(ParamArray boxes As String())
            For Each b As String In boxes
                Ctl(Of CheckBox)(b).Checked = True
            Next
        End Sub

        ''' <summary>Types the key and clicks the menu's "查找"; returns the list's status cells.</summary>
        Public Function Look(key As String) As String()
            Ctl(Of TextBox)("TPdfSearchKey").Text = key
            ' PerformClick runs the menu handler, and so the whole search, before it returns;
            ' DoEvents then flushes the grid updates it queued.
            CType(Form.MainMenuStrip.Items("MenuOperations"), ToolStripMenuItem).DropDownItems("MenuOpRun").PerformClick()
            Application.DoEvents()
            ' CStr turns an empty status cell (Nothing) into Nothing rather than failing, so every
            ' row yields one entry.
            Return Ctl(Of DataGridView)("PageGrid").Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(8).Value)).ToArray()
        End Function

        Private Sub Clock_Tick(sender As Object, e As EventArgs) Handles Clock.Tick
            ' The open forms are copied to a list first, because closing a form changes
            ' Application.OpenForms during the loop.
            For Each open As Form In Application.OpenForms.Cast(Of Form)().ToList()
                ' Only visible message box forms other than the main window are touched. Setting
                ' DialogResult closes the modal box, and its ShowDialog returns No.
                If open IsNot Form AndAlso open.Visible AndAlso open.GetType().Name = "MessageBoxForm" Then open.DialogResult = DialogResult.No
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Clock is stopped before the form is disposed, so no late tick walks the forms of a
            ' torn-down window.
            Clock.Stop()
            Form.Dispose()
        End Sub
    End Class

    ''' <summary>A new PDF (to be saved) of 595 x 842 pages, each holding its lines of Helvetica 14 text, one below the other from the top.</summary>
    Private Shared Function NewPdf(ParamArray pages As String()()) As PdfDocument
        ' Builds the PDF by hand: one Helvetica font object is shared by every page, and each page
        ' gets its own resources and content stream.
        Dim pdf As New PdfDocument()
        Dim font As New PdfDictionary(pdf)
        font.Elements.SetName("/Type", "/Font") : font.Elements.SetName("/Subtype", "/Type1")
        font.Elements.SetName("/BaseFont", "/Helvetica") : font.Elements.SetName("/Encoding", "/WinAnsiEncoding")
        ' The font is added once as an indirect object, so each page can point to it by reference
        ' instead of holding a copy.
        pdf.Internals.AddObject(font)
        For Each lines As String() In pages
            Dim page As PdfPage = pdf.AddPage()
            page.Width = PdfSharp.Drawing.XUnit.FromPoint(595) : page.Height = PdfSharp.Drawing.XUnit.FromPoint(842)
            ' Each page's resources map the name /F1, which the content stream uses, to the shared
            ' font.
            Dim fonts As New PdfDictionary(pdf), resources As New PdfDictionary(pdf)
            fonts.Elements("/F1") = font.Reference
            resources.Elements("/Font") = fonts
            page.Elements("/Resources") = resources
            ' Line i starts at x 72, y 800 − 30·i. For example, the second line (i = 1) sits at y
            ' 770. Each line is placed inside ( ) as it is, so page text must not contain
            ' parentheses or backslashes.
            Dim ops As String = String.Concat(lines.Select(Function(l, i) "BT /F1 14 Tf 72 " & (800 - 30 * i) & " Td (" & l & ") Tj ET" & vbLf))
            Dim content As New PdfDictionary(pdf)
            ' The operators are encoded as ASCII, so any character outside ASCII would turn into
            ' "?" in the page text.
            content.CreateStream(Text.Encoding.ASCII.GetBytes(ops))
            pdf.Internals.AddObject(content)
            page.Elements("/Contents") = content.Reference
        Next
        Return pdf
    End Function

    ''' <summary>The text of page n as pdftotext reads it.</summary>
    Private Shared Function PageText(file As String, n As Integer) As String
        ' The page range is narrowed to the single page n, and the final "-" sends the text to
        ' standard output instead of to a file.
        Return Tool("pdftotext", "-f " & n & " -l " & n & " """ & file & """ -")
    End Function

    <Fact>
    Public Sub SearchReportsEachHitWithItsPageInTheStatusCell()
        Dim dir As String = NewFolder()
        Dim src As String = Path.Combine(dir, "a.pdf")
        ' Six pages, so a half-page limit stops after page 3. Page 1 has one "invoice" and page 3
        ' has two in different cases; the hits on pages 4 to 6 are never reached.
        NewPdf({"Invoice 1001", "Total due"}, {"No match here"}, {"invoice 1002", "INVOICE copy"}, {"Invoice 4"}, {"Invoice 5"}, {"Invoice 6"}).Save(src)
        Using w As New SearchWindow(dir, 0, src)
            ' A non-member search stops at half the pages: pages 4 to 6 are not searched.
            Dim report As String = w.Look("invoice")(0)
            ' The plain search ignores case, which is why page 3 counts two. Every report line
            ' ends in CRLF, and pages without hits get no page line.
            Assert.Equal("第1页" & vbCrLf & "命中1" & vbCrLf & "命中0" & vbCrLf & "第3页" & vbCrLf & "命中2" & vbCrLf, report)
            Dim grid As DataGridView = w.Ctl(Of DataGridView)("PageGrid")
            ' A click on the status cell (column 8, row 0) is simulated: the current cell is set
            ' as a real click would set it, then the private handler is invoked by reflection with
            ' matching event args.
            grid.CurrentCell = grid.Rows(0).Cells(8)
            ' The report box is emptied first, so the assertion below proves the handler filled it
            ' from the row's stored report.
            w.Ctl(Of TextBox)("TPdfSearchReport").Text = ""
            GetType(QuaveLin.Form1).GetMethod("DG_CellContentClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(w.Form, {grid, New DataGridViewCellEventArgs(8, 0)})
            Assert.Equal(report, w.Ctl(Of TextBox)("TPdfSearchReport").Text)
            ' A regular expression keeps its case ("\S" is not "\s"), and the odd pages are all searched, not only the first.
            w.Check("ChPdfSearchRex")
            w.Ctl(Of CheckBox)("ChPdfSearchAllPage").Checked = False
            ' Index 3 of the range combo limits the search to odd pages. Page 5 is odd but lies
            ' past the three searched pages.
            w.Ctl(Of ComboBox)("CmbPdfPageRange").SelectedIndex = 3
            Assert.Equal("第1页" & vbCrLf & "命中1" & vbCrLf & "第3页" & vbCrLf & "命中1" & vbCrLf, w.Look("\S+ \d+")(0))
        End Using
        ' A search alone writes nothing.
        Assert.Equal({src}, Directory.GetFiles(dir))
    End Sub

    <Fact>
    Public Sub DeleteReplaceAndHighlightWriteTheHitsChanged()
        ' Page 1 holds the hit, and page 2 lies past the half-page limit of a two-page file.
        Dim dir As String = NewFolder()
        Dim src As String = Path.Combine(dir, "a.pdf")
        NewPdf({"Draft copy of the plan", "Second line"}, {"Draft copy on page two"}).Save(src)
        Dim out As New Dictionary(Of String, String)
        Using w As New SearchWindow(dir, 0, src)
            ' The three jobs run one after another in the same window, each writing to its own
            ' subfolder named after its checkbox, so no job's output overwrites another's.
            For Each job As String In {"ChPdfSearchAndDel", "ChPdfSearchAndReplace", "ChPdfSearchAndHighLight"}
                out(job) = Path.Combine(dir, job, "a.pdf")
                Directory.CreateDirectory(Path.GetDirectoryName(out(job)))
                w.Ctl(Of TextBox)("TOutputDir").Text = Path.GetDirectoryName(out(job))
                w.Check(job)
                If job = "ChPdfSearchAndReplace" Then
                    Dim typed As ComboBox = w.Ctl(Of ComboBox)("CmbPdfSearchAndReplaceText")
                    ' Clearing the selection before typing means the replacement is the typed
                    ' text, not a list entry.
                    typed.SelectedIndex = -1
                    typed.Text = "FINAL"
                End If
                w.Look("draft")
                ' The job is unchecked again so that the next pass runs only its own job.
                w.Ctl(Of CheckBox)(job).Checked = False
            Next
        End Using
        ' Page 1 of 2 is changed; page 2 is past the non-member's half.
        Assert.Equal("copy of the plan" & vbLf & "Second line", PageText(out("ChPdfSearchAndDel"), 1).Trim())
        ' The new word is drawn in a font of the machine's, so its run may join the next word's.
        Dim replaced As String = PageText(out("ChPdfSearchAndReplace"), 1), lit As String = PageText(out("ChPdfSearchAndHighLight"), 1)
        ' StartsWith is used instead of an exact match because the replacement word may run into
        ' the next word.
        Assert.True(replaced.StartsWith("FINAL") AndAlso replaced.Contains("copy of the plan") AndAlso Not replaced.Contains("Draft"), replaced)
        ' Searching for "Draft" from index 1 proves the highlighted word appears only once, so
        ' highlighting did not duplicate the text.
        Assert.True(lit.StartsWith("Draft") AndAlso lit.Contains("copy of the plan") AndAlso lit.IndexOf("Draft", 1) < 0, lit)
        For Each f As String In out.Values
            Assert.Equal("Draft copy on page two", PageText(f, 2).Trim())
        Next
        ' The highlight is yellow behind the word: at 72 dpi the word is about x 72 to 105, y 30 to 45.
        Tool("pdftoppm", "-r 72 -f 1 -l 1 -png -singlefile """ & out("ChPdfSearchAndHighLight") & """ """ & Path.Combine(dir, "lit") & """")
        Using page As New Drawing.Bitmap(Path.Combine(dir, "lit.png"))
            Dim yellow As Integer = 0
            ' The scanned window is 36 × 19 = 684 pixels, so more than 200 yellow pixels means
            ' roughly 30% of it is covered.
            For x As Integer = 70 To 105
                For y As Integer = 28 To 46
                    Dim c As Drawing.Color = page.GetPixel(x, y)
                    If c.R > 200 AndAlso c.G > 200 AndAlso c.B < 100 Then yellow += 1
                Next
            Next
            Assert.True(yellow > 200, yellow & " yellow pixels")
        End Using
    End Sub

    <Fact>
    Public Sub DeleteModeCropsHeaderAndFooterAndKeepsThePageNumber()
        Dim dir As String = NewFolder()
        Dim src As String = Path.Combine(dir, "a.pdf")
        ' The header line is at y 800, the body at 410 and the footer at 20 (the page is 842 high).
        Dim lines As String() = {"Header ACME"}.Concat(Enumerable.Repeat("", 12)).Concat({"Body text"}).Concat(Enumerable.Repeat("", 12)).Concat({"Footer note"}).ToArray()
        NewPdf(lines, lines).Save(src)
        Dim out As String = Path.Combine(dir, "out", "a.pdf")
        Directory.CreateDirectory(Path.GetDirectoryName(out))
        ' Mode 1 is the delete mode. The key below matches nothing, so only the header and footer
        ' work changes the file.
        Using w As New SearchWindow(Path.GetDirectoryName(out), 1, src)
            w.Check("ChPdfDelHeader", "ChPdfDelFooter")
            w.Look("no such text")
        End Using
        Dim boxes As String = Tool("pdfinfo", "-box -f 1 -l 2 """ & out & """")
        ' Page 1's crop box removes 70 points from the bottom and 842 − 772 = 70 from the top.
        ' Page 2 keeps the full 595 × 842 box.
        Assert.Matches("Page +1 CropBox: +0\.00 +70\.00 +595\.00 +772\.00", boxes)
        Assert.Matches("Page +2 CropBox: +0\.00 +0\.00 +595\.00 +842\.00", boxes)
        ' Page 1 gets its number drawn above the new bottom edge; page 2 is past the non-member's half.
        Assert.Equal("Header ACME" & vbLf & vbLf & "Body text" & vbLf & vbLf & "1" & vbLf & vbLf & "Footer note", PageText(out, 1).Trim())
        Assert.Equal("Header ACME" & vbLf & vbLf & "Body text" & vbLf & vbLf & "Footer note", PageText(out, 2).Trim())
    End Sub

    <Fact>
    Public Sub DeleteModeRemovesWatermarksStampsBookmarksAndLinks()
        Dim dir As String = NewFolder()
        Dim src As String = Path.Combine(dir, "a.pdf")
        Dim pdf As PdfDocument = NewPdf({"Body one"}, {"Body two"})
        ' Every page gets one /Watermark and one /Link annotation over the same rectangle. The
        ' link carries a URI action.
        For Each page As PdfPage In pdf.Pages
            Dim annots As New PdfArray(pdf)
            page.Elements("/Annots") = annots
            For Each subtype As String In {"/Watermark", "/Link"}
                Dim a As New PdfDictionary(pdf)
                a.Elements.SetName("/Type", "/Annot")
                a.Elements.SetName("/Subtype", subtype)
                a.Elements("/Rect") = New PdfRectangle(New PdfSharp.Drawing.XPoint(72, 500), New PdfSharp.Drawing.XPoint(300, 530))
                If subtype = "/Link" Then
                    Dim uri As New PdfDictionary(pdf)
                    uri.Elements.SetName("/S", "/URI")
                    uri.Elements.SetString("/URI", "http://example.com/")
                    a.Elements("/A") = uri
                End If
                pdf.Internals.AddObject(a)
                annots.Elements.Add(a.Reference)
            Next
        Next
        ' One outline entry pointing at page 1 gives the bookmark removal something to remove.
        pdf.Outlines.Add("Chapter one", pdf.Pages(0))
        pdf.Save(src)
        Dim stamped As New Aspose.Pdf.Document(src)
        ' The stamp is added with the Aspose.Pdf library, whose pages are numbered from 1, so the
        ' stamp lands on the first page. The file is then saved over itself.
        stamped.Pages(1).AddStamp(New Aspose.Pdf.TextStamp("CONFIDENTIAL") With {.XIndent = 72, .YIndent = 300})
        stamped.Save(src)

        Dim out As String = Path.Combine(dir, "out", "a.pdf")
        Directory.CreateDirectory(Path.GetDirectoryName(out))
        Using w As New SearchWindow(Path.GetDirectoryName(out), 1, src)
            ' The header crop is turned off, so the page box stays whole and only the chosen
            ' removals run.
            w.Ctl(Of CheckBox)("ChPdfDelHeader").Checked = False
            w.Check("ChPdfDelStampTextWater", "ChPdfDelStampAnno", "ChPdfDelBookmark", "ChPdfDelUrl", "ChPdfDelHyper")
            w.Look("no such text")
        End Using
        ' Only the body text is left on page 1, so the stamp's text is gone.
        Assert.Equal("Body one", PageText(out, 1).Trim())
        ' Import mode opens the output just for reading its objects.
        Using result As PdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(out, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import)
            Assert.Equal(0, result.Outlines.Count)
            ' Returns the annotation subtypes of the zero-based page n, or an empty array when the
            ' page has no /Annots. Each entry is cast as an indirect reference, so a direct
            ' dictionary in the array would throw.
            Dim subtypes = Function(n As Integer) As String()
                               Dim annots As PdfArray = result.Pages(n).Elements.GetArray("/Annots")
                               If annots Is Nothing Then Return {}
                               Return annots.Elements.Select(Function(a) CType(CType(a, PdfSharp.Pdf.Advanced.PdfReference).Value, PdfDictionary).Elements.GetName("/Subtype")).ToArray()
                           End Function
            Assert.Empty(subtypes(0))
            ' Page 2 is past the non-member's half.
            Assert.Equal({"/Watermark", "/Link"}, subtypes(1))
        End Using
    End Sub

    <Fact>
    Public Sub RenameByTitleNamesTheFileAfterPageOnesFirstLine()
        Dim dir As String = NewFolder()
        Dim src As String = Path.Combine(dir, "scan0001.pdf")
        NewPdf({"Annual Budget 2024", "Prepared by the office"}, {"Annex"}).Save(src)
        Dim bytes As Byte() = File.ReadAllBytes(src)
        Using w As New SearchWindow(dir, 0, src)
            w.Check("ChPdfRanameByTitle")
            ' Mode 0 with the key "budget". The rename by title uses page 1's first line as the
            ' new file name.
            w.Look("budget")
            ' The grid row's name cell is updated to the new name as well as the file on disk.
            Assert.Equal("Annual Budget 2024", w.Ctl(Of DataGridView)("PageGrid").Rows(0).Cells(1).Value)
        End Using
        Assert.Equal({Path.Combine(dir, "Annual Budget 2024.pdf")}, Directory.GetFiles(dir))
        ' The bytes are unchanged, so the job renamed the file and did not rewrite it.
        Assert.Equal(bytes, File.ReadAllBytes(Path.Combine(dir, "Annual Budget 2024.pdf")))
    End Sub
End Class
