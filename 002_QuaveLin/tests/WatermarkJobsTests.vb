Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

''' <summary>
''' The watermark mode (CmbFunction 7) driven from the window as a non-member: the job's controls are set, its buttons
''' clicked, and the PDFs it writes are read back by rendering (pdftoppm) and by text positions (pdftotext -bbox).
''' </summary>
<Collection("QuaveLin window")>
Public Class WatermarkJobsTests
    Implements IDisposable

    ''' <summary>
    ''' A fresh folder for each test instance. xUnit builds a new instance for each test, and
    ''' Dispose deletes the folder with everything in it.
    ''' </summary>
    Private ReadOnly Work As String = Path.Combine(Path.GetTempPath(), "wm-tests-" & Guid.NewGuid().ToString("N"))
    ''' <summary>The messages the window showed, in order.</summary>
    Private ReadOnly Shown As New List(Of String)
    ''' <summary>What each file dialog is answered with, in order (text typed into its file name box).</summary>
    Private ReadOnly FileAnswers As New Queue(Of String)

    Public Sub New()
        Directory.CreateDirectory(Work)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Work, True)
    End Sub

    ' ---- the window ----

    Private Shared Function Find(Of T As Control)(f As Form, name As String) As T
        ' Throws when no control has that name, because element 0 of an empty result does not
        ' exist.
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Function AllControls(c As Control) As IEnumerable(Of Control)
        ' Returns every descendant of c, depth first, each followed by its own children, but not c
        ' itself.
        Return c.Controls.Cast(Of Control)().SelectMany(Function(k) {k}.Concat(AllControls(k)))
    End Function

    ''' <summary>Opens the main window in watermark mode with an answerer for its modal boxes: No to signing in and to
    ''' opening the output folder, Yes or OK to the rest; a file dialog gets the next of FileAnswers.</summary>
    Private Sub WithWindow(act As Action(Of QuaveLin.Form1))
        Using f As New QuaveLin.Form1()
            ' As in ConvertJobsTests: Mono's dialog can hang on the thumbnails of pictures it lists, so it opens in an empty folder.
            CType(GetType(QuaveLin.Form1).GetProperty("FileOpen", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f), OpenFileDialog).InitialDirectory = NewFolder()
            f.Show()
            Application.DoEvents()
            ' The answerer polls every 50 ms on the UI thread, so it still runs while a modal box
            ' blocks inside act.
            Dim t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub() Answer(f)
            t.Start()
            Try
                ' The mode is chosen inside Try, so the timer is stopped and disposed even when
                ' the mode change or an assertion in act throws.
                Find(Of ComboBox)(f, "CmbFunction").SelectedIndex = 7
                act(f)
            Finally
                t.Stop()
                t.Dispose()
            End Try
        End Using
    End Sub

    Private Sub Answer(main As Form)
        For Each o As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            ' The main window, hidden forms and forms owned by another thread are skipped, so only
            ' this thread's open dialogs are handled.
            If o Is main OrElse Not o.Visible OrElse o.InvokeRequired Then Continue For
            Dim buttons As List(Of Button) = AllControls(o).OfType(Of Button)().ToList()
            ' Message boxes and file dialogs are told apart by their non-public fields: a message
            ' box holds msgbox_text, and a file dialog's form holds an owner that is a FileDialog.
            Dim message As FieldInfo = o.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
            Dim dialog As FieldInfo = o.GetType().GetField("owner", BindingFlags.Instance Or BindingFlags.NonPublic)
            If message IsNot Nothing Then
                Dim text As String = CStr(message.GetValue(o))
                ' The text is recorded before the click, so tests can check which messages
                ' appeared and in what order.
                Shown.Add(text)
                Dim want As String = If(text.Contains("登录") OrElse text.Contains("打开"), "No", "Yes")
                ' If the box has no button with the wanted text, OK is clicked instead. First
                ' throws when there is no OK either.
                Dim b As Button = If(buttons.FirstOrDefault(Function(x) x.Text = want), buttons.First(Function(x) x.Text = "OK"))
                b.PerformClick()
            ElseIf dialog IsNot Nothing AndAlso TypeOf dialog.GetValue(o) Is FileDialog Then
                ' The dialog's non-public file-name combo is filled with the next queued answer,
                ' and Open is pressed. Dequeue throws if a test queued too few answers.
                Dim fileName As ComboBox = CType(GetType(FileDialog).GetField("fileNameComboBox", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(dialog.GetValue(o)), ComboBox)
                fileName.Text = FileAnswers.Dequeue()
                buttons.First(Function(x) x.Text = "Open").PerformClick()
            End If
        Next
    End Sub

    ''' <summary>Clicks a menu item of the window's menu strip, found by name.</summary>
    Private Shared Sub ClickMenu(f As Form, name As String)
        ' Starts from the top-level items of every menu strip in the window.
        Dim items As IEnumerable(Of ToolStripItem) = AllControls(f).OfType(Of MenuStrip)().SelectMany(Function(m) m.Items.Cast(Of ToolStripItem)())
        Do While items.Any()
            Dim hit As ToolStripItem = items.FirstOrDefault(Function(i) i.Name = name)
            If hit IsNot Nothing Then hit.PerformClick() : Return
            ' Goes one level deeper: the next pass looks only at the drop-down items of the
            ' current level. ToList fixes each level, so the query is not rebuilt from the whole
            ' chain on every pass.
            items = items.OfType(Of ToolStripMenuItem)().SelectMany(Function(m) m.DropDownItems.Cast(Of ToolStripItem)()).ToList()
        Loop
        ' Reached only after every level has been searched without a match.
        Throw New ArgumentException("no menu item " & name)
    End Sub

    ''' <summary>Puts PDFs in the file list as the add-files menu does: check mark, name, extension, folder.</summary>
    Private Shared Sub List(f As Form, ParamArray pdfs As String())
        Dim grid As DataGridView = Find(Of DataGridView)(f, "PageGrid")
        For Each pdf As String In pdfs
            ' The row is added with just the check mark, and its other cells are then set by
            ' index.
            grid.Rows.Add("√")
            Dim row As DataGridViewRow = grid.Rows(grid.Rows.Count - 1)
            row.Cells(1).Value = Path.GetFileNameWithoutExtension(pdf)
            ' Mid from position 2 drops the leading dot, so ".pdf" becomes "pdf".
            row.Cells(2).Value = Mid(Path.GetExtension(pdf), 2)
            row.Cells(3).Value = Path.GetDirectoryName(pdf)
        Next
    End Sub

    Private Shared Sub Choose(f As Form, combo As String, index As Integer)
        Find(Of ComboBox)(f, combo).SelectedIndex = index
    End Sub

    Private Shared Sub SetNumber(f As Form, box As String, value As Decimal)
        ' Setting Value outside the control's Minimum to Maximum throws
        ' ArgumentOutOfRangeException, so each test's numbers must fit those ranges.
        Find(Of NumericUpDown)(f, box).Value = value
    End Sub

    ' ---- inputs ----

    ''' <summary>An A4 PDF of the given pages, each with a line of black body text (Helvetica) near its top left.</summary>
    Private Function MakePdf(name As String, pages As Integer, Optional body As String = "body text") As String
        Dim file As String = Path.Combine(Work, name)
        Using doc As New PdfDocument()
            Dim font As New PdfDictionary(doc)
            font.Elements.SetName("/Type", "/Font")
            font.Elements.SetName("/Subtype", "/Type1")
            font.Elements.SetName("/BaseFont", "/Helvetica")
            doc.Internals.AddObject(font)
            For i As Integer = 1 To pages
                Dim page As PdfPage = doc.AddPage()
                page.Width = PdfSharp.Drawing.XUnit.FromPoint(595) : page.Height = PdfSharp.Drawing.XUnit.FromPoint(842)
                Dim fonts As New PdfDictionary(doc)
                fonts.Elements("/F1") = font.Reference
                page.Resources.Elements("/Font") = fonts
                ' Page i shows "body i" at x 40, y 800 in 10-point type. For example,
                ' MakePdf("m.pdf", 4, "SECRET") gives "SECRET 1" to "SECRET 4". The body text goes
                ' inside ( ) as it is.
                page.Contents.AppendContent().CreateStream(System.Text.Encoding.ASCII.GetBytes($"BT /F1 10 Tf 40 800 Td ({body} {i}) Tj ET"))
            Next
            doc.Save(file)
        End Using
        Return file
    End Function

    ''' <summary>Adds to page 1 of a PDF a watermark annotation whose appearance is a red box at the rectangle given (points).</summary>
    Private Shared Sub Annotate(pdf As String, llx As Double, lly As Double, urx As Double, ury As Double)
        Using doc As PdfDocument = PdfSharp.Pdf.IO.PdfReader.Open(pdf, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Modify)
            Dim look As New PdfDictionary(doc)
            look.Elements.SetName("/Type", "/XObject")
            look.Elements.SetName("/Subtype", "/Form")
            ' The appearance form's box is sized to the rectangle. For example, (100, 300, 300,
            ' 400) gives 200 × 100, and that whole area is filled red.
            look.Elements("/BBox") = New PdfRectangle(New XPoint(0, 0), New XPoint(urx - llx, ury - lly))
            look.CreateStream(System.Text.Encoding.ASCII.GetBytes($"1 0 0 rg 0 0 {urx - llx} {ury - lly} re f"))
            doc.Internals.AddObject(look)
            Dim appearance As New PdfDictionary(doc)
            appearance.Elements("/N") = look.Reference
            Dim annotation As New PdfDictionary(doc)
            annotation.Elements.SetName("/Type", "/Annot")
            annotation.Elements.SetName("/Subtype", "/Watermark")
            annotation.Elements("/Rect") = New PdfRectangle(New XPoint(llx, lly), New XPoint(urx, ury))
            ' Flag value 4 is the Print bit of the annotation flags, so the appearance is drawn
            ' when the page is rendered.
            annotation.Elements.SetInteger("/F", 4)
            annotation.Elements("/AP") = appearance
            doc.Internals.AddObject(annotation)
            ' Page 1's /Annots is replaced with a one-element array, so any annotations already on
            ' that page are dropped.
            doc.Pages(0).Elements("/Annots") = New PdfArray(doc, annotation.Reference)
            doc.Save(pdf)
        End Using
    End Sub

    ''' <summary>A picture of one colour, w x h pixels.</summary>
    Private Function MakePicture(name As String, w As Integer, h As Integer, c As Color) As String
        Dim file As String = Path.Combine(Work, name)
        Using bmp As New Bitmap(w, h)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(c)
            End Using
            ' A name ending in ".jpg" is saved as JPEG; any other name is saved as PNG.
            bmp.Save(file, If(name.EndsWith(".jpg"), Imaging.ImageFormat.Jpeg, Imaging.ImageFormat.Png))
        End Using
        Return file
    End Function

    ' ---- reading back ----

    ''' <summary>A page rendered at 36 dpi: one pixel is two points.</summary>
    Private Function Render(pdf As String, page As Integer) As Bitmap
        ' Each render gets its own unique stem, and -singlefile writes stem.png. At 36 dpi a 595 ×
        ' 842 page comes out about 298 × 421 pixels.
        Dim stem As String = Path.Combine(Work, "render-" & Guid.NewGuid().ToString("N"))
        Tool("pdftoppm", $"-png -r 36 -f {page} -l {page} -singlefile ""{pdf}"" ""{stem}""")
        Using fs As New FileStream(stem & ".png", FileMode.Open)
            Return New Bitmap(fs)
        End Using
    End Function

    ''' <summary>The share of the pixels in a box given in points from the page's lower left that pass the test.</summary>
    Private Shared Function Share(bmp As Bitmap, llx As Double, lly As Double, urx As Double, ury As Double, test As Func(Of Color, Boolean)) As Double
        Dim hit, all As Integer
        ' A point box becomes pixel rows by halving and flipping, row = (842 − y) / 2. For
        ' example, lly 0 and ury 40 give rows 401 to 420. CInt rounds halves to even.
        For y As Integer = CInt((842 - ury) / 2) To CInt((842 - lly) / 2) - 1
            For x As Integer = CInt(llx / 2) To CInt(urx / 2) - 1
                all += 1
                If test(bmp.GetPixel(x, y)) Then hit += 1
            Next
        Next
        ' The result is a fraction from 0 to 1. An empty box gives 0/0, which is NaN.
        Return hit / all
    End Function

    ''' <summary>
    ''' Loose colour tests that allow for antialiasing and JPEG noise. Each one asks for one strong
    ''' channel and two weak ones.
    ''' </summary>
    Private Shared ReadOnly Reddish As Func(Of Color, Boolean) = Function(c) c.R > 150 AndAlso c.G < 120 AndAlso c.B < 120
    Private Shared ReadOnly Blueish As Func(Of Color, Boolean) = Function(c) c.B > 150 AndAlso c.R < 120 AndAlso c.G < 120
    Private Shared ReadOnly Greenish As Func(Of Color, Boolean) = Function(c) c.G > 120 AndAlso c.R < 100 AndAlso c.B < 100

    ''' <summary>The words of a PDF as pdftotext -bbox gives them: page, text and box (points, from the top left).</summary>
    Private Shared Function Words(pdf As String) As List(Of Tuple(Of Integer, String, RectangleF))
        Dim result As New List(Of Tuple(Of Integer, String, RectangleF))
        Dim page As Integer = 0
        ' The page counter goes up at each <page element, so word page numbers start at 1.
        For Each line As String In Tool("pdftotext", $"-bbox ""{pdf}"" -").Split(ChrW(10))
            If line.Contains("<page ") Then page += 1
            Dim m As Match = Regex.Match(line, "xMin=""([\d.]+)"" yMin=""([\d.]+)"" xMax=""([\d.]+)"" yMax=""([\d.]+)"">([^<]*)</word>")
            If m.Success Then
                ' The four coordinates are parsed with the invariant culture, so the "." decimal
                ' point parses the same on any machine locale.
                Dim v As Single() = Enumerable.Range(1, 4).Select(Function(k) Single.Parse(m.Groups(k).Value, Globalization.CultureInfo.InvariantCulture)).ToArray()
                ' HtmlDecode turns entities such as &amp; back into their characters. The box is
                ' xMin, yMin, xMax, yMax, with y measured down from the top.
                result.Add(Tuple.Create(page, Net.WebUtility.HtmlDecode(m.Groups(5).Value), RectangleF.FromLTRB(v(0), v(1), v(2), v(3))))
            End If
        Next
        Return result
    End Function

    ' ---- the jobs ----

    ''' <summary>Sets the folder the job writes to (save-as on).</summary>
    Private Function OutputTo(f As Form) As String
        ' Every run in a test writes to the same out folder, so a later run overwrites the same
        ' file names.
        Dim dir As String = Path.Combine(Work, "out")
        Directory.CreateDirectory(dir)
        Find(Of CheckBox)(f, "ChSaveAs").Checked = True
        Find(Of TextBox)(f, "TOutputDir").Text = dir
        Return dir
    End Function

    ''' <summary>A fixed text mark (mode 0) in a chosen font, colour, size, opacity and angle, on the odd pages, centred.</summary>
    <Fact>
    Public Sub TextMarkGoesOnTheChosenPagesInItsFontColourOpacityAndAngle()
        Dim a As String = MakePdf("a.pdf", 3)
        Dim outDir As String = Nothing
        WithWindow(Sub(f)
                       List(f, a)
                       outDir = OutputTo(f)
                       ' Picking 1 and then 0 makes the mode really change. Setting an index that
                       ' is already selected raises no change event.
                       Choose(f, "CmbPdfWaters", 1)
                       Choose(f, "CmbPdfWaters", 0)
                       ' Index 5 means odd pages, so on a three-page file only pages 1 and 3
                       ' should get the mark.
                       Choose(f, "CmbPdfWaterPages", 5)
                       Find(Of TextBox)(f, "TDelWaterText").Text = "WMTEXT"
                       Find(Of ComboBox)(f, "CmbWaterFontname").Text = "DejaVu Serif"
                       Find(Of PictureBox)(f, "PicWaterColor").BackColor = Color.Red
                       SetNumber(f, "NWaterFontSize", 60)
                       SetNumber(f, "NSYOpacity", 50)
                       SetNumber(f, "NRotateAngle", 90)
                       ClickMenu(f, "MenuOpRun")
                   End Sub)
        Dim result As String = Path.Combine(outDir, "a.pdf")
        Dim marks = Words(result).Where(Function(w) w.Item2 = "WMTEXT").ToList()
        Assert.Equal({1, 3}, marks.Select(Function(w) w.Item1))
        Dim box As RectangleF = marks(0).Item3
        ' A 90° turn makes the word's box taller than it is wide.
        Assert.True(box.Height > 2 * box.Width, "turned upright: " & box.ToString())
        ' The mark's centre should lie near the page centre, about (297.5, 421).
        Assert.InRange(box.X + box.Width / 2, 250, 320)
        Assert.InRange(box.Y + box.Height / 2, 400, 500)
        Assert.Contains("DejaVu Serif", Tool("pdffonts", $"""{result}"""))
        ' Red at 50% opacity over white blends to about (255, 128, 128): a strong red channel with
        ' green and blue roughly equal.
        Dim pink As Func(Of Color, Boolean) = Function(c) c.R > 200 AndAlso c.G > 80 AndAlso c.G < 180 AndAlso Math.Abs(CInt(c.G) - c.B) < 20
        Using page1 As Bitmap = Render(result, 1), page2 As Bitmap = Render(result, 2)
            ' The word box is measured from the top and is turned into Share's bottom-left points
            ' with 842 − Bottom and 842 − Y.
            Assert.True(Share(page1, box.X, 842 - box.Bottom, box.Right, 842 - box.Y, pink) > 0.05)
            Assert.Equal(0.0, Share(page2, 0, 0, 595, 842, Reddish) + Share(page2, 0, 0, 595, 842, pink))
        End Using
        ' The source file is left without the mark.
        Assert.DoesNotContain(Words(a), Function(w) w.Item2 = "WMTEXT")
    End Sub

    ''' <summary>A fixed picture (mode 1) at the lower left of every listed PDF; a non-member's run stops after four files.
    ''' Then a same-name picture beside each PDF (mode 7) at the centre.</summary>
    <Fact>
    Public Sub PictureMarkGoesWhereAskedAndANonMemberGetsFourFiles()
        ' Five single-page files. The run should stop after four and raise a sign-in message.
        Dim pdfs As String() = Enumerable.Range(1, 5).Select(Function(i) MakePdf("p" & i & ".pdf", 1)).ToArray()
        Dim blue As String = MakePicture("blue.png", 120, 80, Color.Blue)
        ' A green picture named like p1.pdf, for the same-name mode run later in this test.
        MakePicture("p1.jpg", 90, 90, Color.Green)
        Dim outDir As String = Nothing
        WithWindow(Sub(f)
                       List(f, pdfs)
                       outDir = OutputTo(f)
                       Choose(f, "CmbPdfWaters", 1)
                       Choose(f, "CmbPdfWaterPos", 6)
                       Choose(f, "CmbPdfWaterPages", 0)
                       Find(Of Label)(f, "LPicSY").Text = blue
                       SetNumber(f, "NRotateAngle", 0)
                       SetNumber(f, "NSYOpacity", 100)
                       ClickMenu(f, "MenuOpRun")
                   End Sub)
        Assert.Contains(Shown, Function(m) m.Contains("立即登录"))
        Assert.Equal({"p1.pdf", "p2.pdf", "p3.pdf", "p4.pdf"}, Directory.GetFiles(outDir).Select(Function(x) Path.GetFileName(x)).OrderBy(Function(x) x))
        Using page As Bitmap = Render(Path.Combine(outDir, "p4.pdf"), 1)
            ' Position 6 puts the picture in the lower left: the 60 × 40 point corner box is
            ' nearly all blue, and nothing blue lies right of x 150.
            Assert.True(Share(page, 0, 0, 60, 40, Blueish) > 0.9)
            Assert.Equal(0.0, Share(page, 150, 0, 595, 842, Blueish))
        End Using
        WithWindow(Sub(f)
                       List(f, pdfs(0), pdfs(1))
                       OutputTo(f)
                       Choose(f, "CmbPdfWaters", 7)
                       Choose(f, "CmbPdfWaterPages", 0)
                       SetNumber(f, "NRotateAngle", 0)
                       SetNumber(f, "NSYOpacity", 100)
                       ClickMenu(f, "MenuOpRun")
                       ' p2.pdf has no same-name picture beside it, so its row (index 1) gets the
                       ' failure status while p1 is written.
                       Assert.Equal("失败！", Find(Of DataGridView)(f, "PageGrid").Rows(1).Cells(8).Value)
                   End Sub)
        Using page As Bitmap = Render(Path.Combine(outDir, "p1.pdf"), 1)
            ' The 40 × 40 point box around the page centre (297, 421) is almost all green. This
            ' p1.pdf overwrote the earlier one in the same out folder.
            Assert.True(Share(page, 277, 401, 317, 441, Greenish) > 0.9)
        End Using
        ' A listed file that does not open gets no output, not the file before it.
        File.WriteAllText(Path.Combine(Work, "bad.pdf"), "not a pdf")
        WithWindow(Sub(f)
                       List(f, pdfs(0), Path.Combine(Work, "bad.pdf"))
                       OutputTo(f)
                       Choose(f, "CmbPdfWaters", 1)
                       Find(Of Label)(f, "LPicSY").Text = blue
                       ClickMenu(f, "MenuOpRun")
                   End Sub)
        ' After bad.pdf fails to open, no earlier file's result is saved under its name.
        Assert.False(File.Exists(Path.Combine(outDir, "bad.pdf")))
    End Sub

    ''' <summary>Tiling (9) covers the page; with a text and a picture (mode 4), the text goes in the header and footer (12) and the
    ''' picture where the second list puts it (13, custom: 10% from the left, 80% down).</summary>
    <Fact>
    Public Sub TilingHeaderFooterAndCustomPositions()
        Dim a As String = MakePdf("a.pdf", 1)
        Dim blue As String = MakePicture("blue.png", 60, 40, Color.Blue)
        Dim outDir As String = Nothing
        WithWindow(Sub(f)
                       List(f, a)
                       outDir = OutputTo(f)
                       Choose(f, "CmbPdfWaters", 1)
                       Choose(f, "CmbPdfWaters", 0)
                       Choose(f, "CmbPdfWaterPos", 9)
                       Find(Of TextBox)(f, "TDelWaterText").Text = "TILE"
                       SetNumber(f, "NWaterFontSize", 40)
                       SetNumber(f, "NRotateAngle", 0)
                       ClickMenu(f, "MenuOpRun")
                   End Sub)
        ' Tiling at size 40 should give at least 12 copies that reach near every edge of the page.
        Dim tiles = Words(Path.Combine(outDir, "a.pdf")).Where(Function(w) w.Item2 = "TILE").Select(Function(w) w.Item3).ToList()
        Assert.True(tiles.Count >= 12, tiles.Count & " tiles")
        Assert.True(tiles.Min(Function(t) t.X) < 10 AndAlso tiles.Max(Function(t) t.Right) > 450)
        Assert.True(tiles.Min(Function(t) t.Y) < 60 AndAlso tiles.Max(Function(t) t.Bottom) > 800)
        WithWindow(Sub(f)
                       List(f, a)
                       OutputTo(f)
                       Choose(f, "CmbPdfWaters", 4)
                       ' Mode 4 marks text and a picture together. Index 12 places the text in
                       ' both the header and the footer, and the second list places the picture.
                       Choose(f, "CmbPdfWaterPos", 12)
                       Choose(f, "CmbPdfWaterPos2", 13)
                       SetNumber(f, "NWaterPosX2", 10)
                       SetNumber(f, "NWaterPosY2", 80)
                       Find(Of TextBox)(f, "TDelWaterText").Text = "EDGE"
                       Find(Of Label)(f, "LPicSY").Text = blue
                       SetNumber(f, "NSYOpacity", 100)
                       ClickMenu(f, "MenuOpRun")
                   End Sub)
        Dim result As String = Path.Combine(outDir, "a.pdf")
        Dim edges = Words(result).Where(Function(w) w.Item2 = "EDGE").Select(Function(w) w.Item3.Y).OrderBy(Function(y) y).ToList()
        Assert.Equal(2, edges.Count)
        ' Sorted by their top edge, one EDGE word sits near the top and one near the bottom of the
        ' 842-point page.
        Assert.InRange(edges(0), 50, 80)
        Assert.InRange(edges(1), 740, 762)
        Using page As Bitmap = Render(result, 1)
            ' 10% of 595 is 59.5, and 80% down 842 is 673.6 from the top, or about 168 from the
            ' bottom. The checked box starts just inside that point. The under-1% total below
            ' shows only one picture was drawn.
            Assert.True(Share(page, 62, 171, 100, 198, Blueish) > 0.9)
            Assert.True(Share(page, 0, 0, 595, 842, Blueish) < 0.01)
        End Using
    End Sub

    ''' <summary>The paired lists read by the "+..." button: text lines from a file for one copy of a PDF per line (mode 5; a
    ''' non-member gets the first three), pictures from the file dialog for one PDF each (mode 3).</summary>
    <Fact>
    Public Sub PairedListsMarkOneCopyPerLineAndOnePictureEachFile()
        Dim a As String = MakePdf("a.pdf", 1), b As String = MakePdf("b.pdf", 1)
        Dim lines As String = Path.Combine(Work, "lines.txt")
        ' The blank second line is skipped, so five lines become five list items.
        File.WriteAllText(lines, "甲方" & vbCrLf & vbCrLf & "乙方" & vbCrLf & "丙方" & vbCrLf & "丁方" & vbCrLf & "戊方" & vbCrLf)
        Dim blue As String = MakePicture("blue.png", 60, 40, Color.Blue), green As String = MakePicture("green.png", 60, 40, Color.Green)
        Dim outDir As String = Nothing
        WithWindow(Sub(f)
                       List(f, a)
                       outDir = OutputTo(f)
                       Choose(f, "CmbPdfWaters", 5)
                       Choose(f, "CmbPdfWaterPages", 0)
                       FileAnswers.Enqueue(lines)
                       ' The "+" button opens the file dialog, which is answered with the lines
                       ' file, and the lines fill CmbPdfPairedWater.
                       Find(Of Button)(f, "CmdWaterAdd").PerformClick()
                       Assert.Equal({"甲方", "乙方", "丙方", "丁方", "戊方"}, Find(Of ComboBox)(f, "CmbPdfPairedWater").Items.Cast(Of String)())
                       SetNumber(f, "NRotateAngle", 0)
                       ClickMenu(f, "MenuOpRun")
                   End Sub)
        ' Mode 5 writes copies into a subfolder named after the PDF. Ordinal order is by code
        ' point: 丙 U+4E19, then 乙 U+4E59, then 甲 U+7532.
        Dim copies As String() = Directory.GetFiles(Path.Combine(outDir, "a")).Select(Function(x) Path.GetFileName(x)).OrderBy(Function(x) x, StringComparer.Ordinal).ToArray()
        Assert.Equal({"丙方.pdf", "乙方.pdf", "甲方.pdf"}, copies)
        For Each copy As String In copies
            ' Each copy holds the body words plus its own line as one extra word.
            Assert.Equal({"body", "text", "1", Path.GetFileNameWithoutExtension(copy)}, Words(Path.Combine(outDir, "a", copy)).Select(Function(w) w.Item2))
        Next
        WithWindow(Sub(f)
                       List(f, a, b)
                       OutputTo(f)
                       Choose(f, "CmbPdfWaters", 3)
                       Choose(f, "CmbPdfWaterPages", 0)
                       ' Both paths go in the name box, each quoted, so the dialog returns two
                       ' files. The first picture goes to a.pdf and the second to b.pdf.
                       FileAnswers.Enqueue($"""{blue}"" ""{green}""")
                       Find(Of Button)(f, "CmdWaterAdd").PerformClick()
                       SetNumber(f, "NRotateAngle", 0)
                       SetNumber(f, "NSYOpacity", 100)
                       ClickMenu(f, "MenuOpRun")
                   End Sub)
        Using pageA As Bitmap = Render(Path.Combine(outDir, "a.pdf"), 1), pageB As Bitmap = Render(Path.Combine(outDir, "b.pdf"), 1)
            ' The 20 × 20 point box around the page centre shows each file's own picture.
            Assert.True(Share(pageA, 287, 411, 307, 431, Blueish) > 0.9)
            Assert.True(Share(pageB, 287, 411, 307, 431, Greenish) > 0.9)
        End Using
    End Sub

    Private Shared ReadOnly Dark As Func(Of Color, Boolean) = Function(c) c.R < 128 AndAlso c.G < 128 AndAlso c.B < 128

    ''' <summary>Marks made before are taken off: watermark annotations and stamps (0), stamps in the header band (3), a picked
    ''' picture (5, picked with its preview) and page text (6); a non-member's removal stops past half the pages.</summary>
    <Fact>
    Public Sub RemovalTakesOffAnnotationsStampsPicturesAndText()
        Dim m As String = MakePdf("m.pdf", 4, "SECRET")
        Annotate(m, 100, 300, 300, 400)
        Dim blue As String = MakePicture("blue.png", 60, 40, Color.Blue)
        WithWindow(Sub(f)
                       List(f, m)
                       ' With save-as off, the marked result ends up in m.pdf itself, as the later
                       ' removals read it from there.
                       Find(Of CheckBox)(f, "ChSaveAs").Checked = False
                       Choose(f, "CmbPdfWaters", 4)
                       ' The text goes in the header band and the picture in the bottom-centre
                       ' band, which is the box checked by footer below.
                       Choose(f, "CmbPdfWaterPos", 10)
                       Choose(f, "CmbPdfWaterPos2", 11)
                       Choose(f, "CmbPdfWaterPages", 0)
                       Find(Of TextBox)(f, "TDelWaterText").Text = "HEADER"
                       Find(Of Label)(f, "LPicSY").Text = blue
                       ClickMenu(f, "MenuOpRun")
                   End Sub)
        Dim annotation As Func(Of Color, Boolean) = Reddish
        Dim outDir As String = Path.Combine(Work, "out")
        ' Runs one removal kind on the marked m.pdf in a new window and returns out/m.pdf. Each
        ' call overwrites the previous result.
        Dim removed As Func(Of Integer, String) =
            Function(kind)
                WithWindow(Sub(f)
                               List(f, m)
                               OutputTo(f)
                               Find(Of RadioButton)(f, "RPdfWaterRemoval").Checked = True
                               Choose(f, "CmbDelWater", kind)
                               Choose(f, "CmbPdfWaterPages", 0)
                               If kind = 6 Then Find(Of TextBox)(f, "TDelWaterText").Text = "SECRET"
                               If kind = 5 Then
                                   ' The preview page is set and CmdPickImg is pressed, which
                                   ' fills CmbDelPicIndex with the pictures found on that page.
                                   ' Its text is a comma-separated list of numbers.
                                   SetNumber(f, "NPrePage", 1)
                                   Find(Of Button)(f, "CmdPickImg").PerformClick()
                                   Dim picked As ComboBox = Find(Of ComboBox)(f, "CmbDelPicIndex")
                                   Dim r As Integer() = picked.Text.Split(","c).Select(Function(v) CInt(v)).ToArray()
                                   Assert.Equal(1, picked.Items.Count)
                                   ' Exactly one picture is found, and its second number lies
                                   ' between 18 and 22.
                                   Assert.InRange(r(1), 18, 22)
                                   Using shown As New Bitmap(Find(Of PictureBox)(f, "PicPre").Image)
                                       Assert.True(Blueish(shown.GetPixel(shown.Width \ 2, shown.Height \ 2)))
                                   End Using
                               End If
                               ClickMenu(f, "MenuOpRun")
                           End Sub)
                Return Path.Combine(outDir, "m.pdf")
            End Function
        Dim texts = Function(pdf As String, page As Integer) Words(pdf).Where(Function(w) w.Item1 = page).Select(Function(w) w.Item2).ToList()
        ' Blue share in the bottom-centre band where the first window placed the picture.
        Dim footer = Function(bmp As Bitmap) Share(bmp, 280, 25, 315, 45, Blueish)

        ' Kind 3 removes the header text from page 1 only. Of 4 pages, the first half (2 pages) is
        ' treated, so page 4 keeps it.
        Dim before As String = removed(3)
        Assert.DoesNotContain("HEADER", texts(before, 1))
        Assert.Contains("HEADER", texts(before, 4))
        Using page As Bitmap = Render(before, 1)
            Assert.True(footer(page) > 0.9)
            ' The red watermark annotation and the footer picture stay after a header-band
            ' removal.
            Assert.True(Share(page, 150, 320, 250, 380, annotation) > 0.9)
        End Using

        Dim all As String = removed(0)
        ' Kind 0 leaves only the body words "SECRET" and "1" on page 1, and removes both the
        ' picture and the red annotation there.
        Assert.Equal({"SECRET", "1"}, texts(all, 1))
        Assert.Contains("HEADER", texts(all, 4))
        Using page As Bitmap = Render(all, 1)
            Assert.Equal(0.0, footer(page))
            Assert.Equal(0.0, Share(page, 0, 0, 595, 842, annotation))
        End Using

        Dim picture As String = removed(5)
        Using page1 As Bitmap = Render(picture, 1), page4 As Bitmap = Render(picture, 4)
            Assert.Equal(0.0, footer(page1))
            ' Kind 5 removes the picked picture from page 1 but not from page 4, and leaves the
            ' header text.
            Assert.True(footer(page4) > 0.9)
        End Using
        Assert.Contains("HEADER", texts(picture, 1))

        Dim text As String = removed(6)
        Using page1 As Bitmap = Render(text, 1), page4 As Bitmap = Render(text, 4)
            ' The checked box lies over the start of the body word "SECRET". Kind 6 leaves no dark
            ' pixels there on page 1, while page 4 keeps its text.
            Assert.Equal(0.0, Share(page1, 52, 796, 80, 812, Dark))
            Assert.True(Share(page4, 52, 796, 80, 812, Dark) > 0.05)
        End Using
    End Sub

    ''' <summary>The preview shows the chosen page fitted into the preview box with the text mark's label at the custom place and
    ''' scaled size, or the picture mark's overlay.</summary>
    <Fact>
    Public Sub PreviewShowsThePageWithTheMarkOverlay()
        Dim a As String = MakePdf("a.pdf", 2)
        Dim blue As String = MakePicture("blue.png", 60, 40, Color.Blue)
        WithWindow(Sub(f)
                       List(f, a)
                       Choose(f, "CmbPdfWaters", 1)
                       Choose(f, "CmbPdfWaters", 0)
                       Choose(f, "CmbPdfWaterPos", 13)
                       SetNumber(f, "NWaterPosX", 25)
                       SetNumber(f, "NWaterPosY", 50)
                       SetNumber(f, "NPrePage", 0)
                       Find(Of TextBox)(f, "TDelWaterText").Text = "PREVIEW"
                       Find(Of Button)(f, "CmdWaterPre").PerformClick()
                       Dim pre As PictureBox = Find(Of PictureBox)(f, "PicPre"), label As Label = Find(Of Label)(f, "LWaterPre")
                       Assert.True(pre.Visible)
                       ' The page is fitted to 380 pixels wide: 842 × 380 / 595 ≈ 537.7, which
                       ' rounds to 538.
                       Assert.Equal(New Size(380, 538), pre.Image.Size)
                       Using shown As New Bitmap(pre.Image)
                           Dim inked As Integer = 0
                           ' The body text at x 40, 42 points from the top, scales to about x 25,
                           ' y 27 pixels, which lies inside this window.
                           For y As Integer = 14 To 30
                               For x As Integer = 24 To 60
                                   If Dark(shown.GetPixel(x, y)) Then inked += 1
                               Next
                           Next
                           Assert.True(inked > 10, inked & " dark pixels where the body text is")
                           ' The page centre stays light, so the text mark is not drawn into the
                           ' page image itself; it is shown by the separate label.
                           Assert.False(Dark(shown.GetPixel(190, 269)))
                       End Using
                       Assert.True(label.Visible)
                       Assert.Equal("PREVIEW", label.Text)
                       ' The custom place of 25% and 50% maps to 0.25 × 380 = 95 and 0.5 × 538 =
                       ' 269.
                       Assert.Equal(New Point(95, 269), label.Location)
                       ' The label's size is the 80-point mark scaled by 380 / 595, which is about
                       ' 51.1 points.
                       Assert.InRange(label.Font.SizeInPoints, 80 * 380 / 595 - 0.5, 80 * 380 / 595 + 0.5)

                       Choose(f, "CmbPdfWaters", 1)
                       Choose(f, "CmbPdfWaterPos", 13)
                       Find(Of Label)(f, "LPicSY").Text = blue
                       SetNumber(f, "NRotateAngle", 0)
                       ' In picture mode the preview shows the picture overlay in PicFor and hides
                       ' the text label.
                       Find(Of Button)(f, "CmdWaterPre").PerformClick()
                       Dim overlay As PictureBox = Find(Of PictureBox)(f, "PicFor")
                       Assert.True(overlay.Visible)
                       Assert.False(label.Visible)
                       Using shown As New Bitmap(overlay.Image)
                           Assert.True(Blueish(shown.GetPixel(shown.Width \ 2, shown.Height \ 2)))
                       End Using
                   End Sub)
    End Sub
End Class
