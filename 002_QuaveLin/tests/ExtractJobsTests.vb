Imports System.Diagnostics
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

''' <summary>
''' The extraction mode (Grp2) as a non-member runs it from the window: pictures with the QR filter, embedded sounds,
''' data by pattern into a text file, and the merge of the extracted sounds. Each test makes its own PDF: three pictures
''' (a drawing, a QR code, a second drawing), the text "Tel: 13812345678" with a link over "http://example.com/page",
''' and two sounds behind screen annotations, as a PDF editor embeds them.
''' </summary>
<Collection("QuaveLin window")>
Public Class ExtractJobsTests
    Implements IDisposable

    ''' <summary>
    ''' A fresh temp folder for each test instance, since xUnit builds a new instance per test;
    ''' every test therefore gets its own PDF, sounds and outputs, and Dispose removes them all
    ''' together.
    ''' </summary>
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "quave-extract-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly _out As String = Path.Combine(_dir, "out")
    Private ReadOnly _pdf As String

    ''' <summary>
    ''' CreateDirectory also creates _dir as the parent of _out, so the folder exists before MakePdf
    ''' writes the pictures, sounds and sample.pdf into it.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(_out)
        _pdf = MakePdf(_dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete takes the generated inputs and everything the window wrote under
        ' _out.
        Directory.Delete(_dir, True)
    End Sub

    <Fact>
    Public Sub PicturesOfEachPageAreWrittenAndTheQRFilterDropsTheQRCode()
        Using f As Form1 = Open()
            Check(f, "ChDrawPics", True) : Check(f, "ChDrawAudios", False)
            ' The first run extracts pictures only, with sound extraction switched off.
            Run(f)
            ' Non-member: the page's loop stops once more than half of its three pictures are written.
            Dim pictures As String() = Directory.GetFiles(Path.Combine(_out, "sample", "提取的图片集")).OrderBy(Function(p) p).ToArray()
            ' Only two of the page's three pictures appear, and the second drawing is never
            ' written. The sizes match the drawing order: the 160 x 120 drawing first, then the
            ' 150 x 150 QR code.
            Assert.Equal({"第1页的第0001.jpg", "第1页的第0002.jpg"}, pictures.Select(AddressOf Path.GetFileName))
            Assert.Equal({New Size(160, 120), New Size(150, 150)}, pictures.Select(AddressOf SizeOf))

            ' The second run uses the same output folder, and the assertion expects just one
            ' picture there: the QR code at 150 x 150 is filtered out, leaving the first drawing.
            Check(f, "ChFilterQRCode", True)
            Run(f)
            pictures = Directory.GetFiles(Path.Combine(_out, "sample", "提取的图片集"))
            Assert.Equal({New Size(160, 120)}, pictures.Select(AddressOf SizeOf))
        End Using
    End Sub

    <Fact>
    Public Sub EmbeddedSoundsAreWrittenAndListed()
        Using f As Form1 = Open()
            ' A second row whose file does not open gets nothing.
            File.WriteAllText(Path.Combine(_dir, "bad.pdf"), "not a pdf")
            ' Rows.Add fills the same four columns that Open fills by hand: mark, name, extension
            ' and folder.
            Ctl(Of DataGridView)(f, "PageGrid").Rows.Add("√", "bad", "pdf", _dir)
            Run(f)
            Dim folder As String = Path.Combine(_out, "sample", "提取的音频集")
            For Each name As String In {"a.mp3", "b.mp3"}
                ' Each extracted sound must match its source mp3 byte for byte.
                Assert.Equal(File.ReadAllBytes(Path.Combine(_dir, name)), File.ReadAllBytes(Path.Combine(folder, name)))
            Next
            ' Both sounds come from sample.pdf, and the unreadable row adds no list entries.
            Assert.Equal(2, Ctl(Of ListBox)(f, "ListBox1").Items.Count)
            ' Directory.GetFiles throws when the folder is missing, so this assertion also
            ' requires the bad row's sound folder to exist, even though it stays empty.
            Assert.Empty(Directory.GetFiles(Path.Combine(_out, "bad", "提取的音频集")))
        End Using
        ' A sound behind a rich media annotation goes to the sounds too.
        Using pdf As New PdfDocument()
            Dim page As PdfPage = pdf.AddPage()
            Dim assets As New PdfDictionary(pdf), content As New PdfDictionary(pdf)
            ' The assets name array pairs each file name with its file specification, so a.mp3 is
            ' reachable only through /RichMediaContent.
            assets.Elements("/Names") = New PdfArray(pdf, New PdfString("a.mp3"), FileSpec(pdf, _dir, "a.mp3").Reference) : content.Elements("/Assets") = assets
            Dim media As PdfDictionary = Add(pdf, "/Type", "/Annot", "/Subtype", "/RichMedia")
            media.Elements("/Rect") = New PdfRectangle(New XPoint(50, 400), New XPoint(90, 440)) : media.Elements("/RichMediaContent") = content
            page.Elements("/Annots") = New PdfArray(pdf, media.Reference)
            pdf.Save(Path.Combine(_dir, "rich.pdf"))
        End Using
        ' A new window starts with only the sample row, and the rich row is added to it.
        Using f As Form1 = Open()
            Ctl(Of DataGridView)(f, "PageGrid").Rows.Add("√", "rich", "pdf", _dir)
            Run(f)
            Assert.Equal(File.ReadAllBytes(Path.Combine(_dir, "a.mp3")), File.ReadAllBytes(Path.Combine(_out, "rich", "提取的音频集", "a.mp3")))
        End Using
    End Sub

    <Fact>
    Public Sub PhoneNumbersAndLinksAreWrittenToTheDataFile()
        Using f As Form1 = Open()
            Check(f, "ChDrawData", True)
            ' The combined pattern: 3 links, 4 phone numbers.
            Ctl(Of ComboBox)(f, "CmbDataPattern").SelectedIndex = 7
            ' The pattern numbers are joined by "|", matching the combined pattern chosen in the
            ' list above.
            Ctl(Of TextBox)(f, "TDrawDataPattern").Text = "3|4"
            Check(f, "ChSaveAsXls", True)
            Run(f)
            ' Single() fails on zero or several matches, so exactly one data file may be written
            ' straight into _out.
            Dim written As String = Directory.GetFiles(_out, "我的提取(*).xls").Single()
            Dim lines As String() = File.ReadAllLines(written, System.Text.Encoding.Default)
            ' The header line carries the full path of the source PDF.
            Assert.Equal("文件名=" & _pdf, lines(0))
            Assert.Equal("第1页" & vbTab & "第1个链接" & vbTab & vbTab & "http://example.com/page", lines(1))
            ' The segment number depends on how the text is split into pieces, so only its digits
            ' are matched.
            Assert.Matches("^第1页" & vbTab & "第\d+段" & vbTab & "13812345678$", lines(2))
            ' The file may contain blank lines, but only three lines carry text: the header, one
            ' link and one phone number.
            Assert.Equal(3, lines.Count(Function(l) l <> ""))
        End Using
    End Sub

    <Fact>
    Public Sub MergingTheExtractedSoundsWritesOneLongerFile()
        Using f As Form1 = Open()
            ' With the default check boxes, this run extracts the two sounds that the merge then
            ' joins.
            Run(f)
            ' A double-click on a column header is no row's.
            GetType(Form1).GetMethod("DG_CellDoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f, {Ctl(Of DataGridView)(f, "PageGrid"), New DataGridViewCellEventArgs(1, -1)})
            ' "Merge after" ticked once the sounds are out ticks "delete the source audio" with it; no pauses between.
            Check(f, "ChMergeAfter", True)
            ' Without silent gaps, the merged length is just the sum of the two one-second clips.
            Check(f, "ChInsertMute", False)
            Using New Answerer()
                Dim merge As ToolStripMenuItem = CType(GetType(Form1).GetProperty("MenuOpMergerMedia", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f), ToolStripMenuItem)
                ' Available is true only when the merge item is offered for the current state.
                Assert.True(merge.Available)
                merge.PerformClick()
            End Using
            Dim merged As String = Path.Combine(_out, "sample(合并的音频).mp3")
            ' Two one-second tones give about 2 s, and the range leaves slack for mp3 framing.
            Assert.InRange(Duration(merged), 1.9, 2.3)
            Assert.False(Directory.Exists(Path.Combine(_out, "sample", "提取的音频集")))   ' the clips' folder, deleted after the merge
        End Using
    End Sub

    Private Function Open() As Form1
        Dim f As New Form1()
        ' Show followed by DoEvents lets the window's show-time handlers run before the test sets
        ' fields and controls.
        f.Show()
        Application.DoEvents()
        ' The program's folder (CutMedia32.dll, Mute.mp3) is where the build copied it, not the test host's.
        GetType(Form1).Assembly.GetType("QuaveLin.通用").GetField("AppPath").SetValue(Nothing, Path.GetDirectoryName(New Uri(GetType(Form1).Assembly.CodeBase).LocalPath))
        ' Index 2 of the function list is the mode these tests drive.
        Ctl(Of ComboBox)(f, "CmbFunction").SelectedIndex = 2
        ' One row, as the add-files menu fills it: check mark, name, extension, folder.
        Dim grid As DataGridView = Ctl(Of DataGridView)(f, "PageGrid")
        grid.Rows.Add("√")
        grid.Rows(0).Cells(1).Value = "sample" : grid.Rows(0).Cells(2).Value = "pdf" : grid.Rows(0).Cells(3).Value = _dir
        ' Setting the current cell to row 0 gives the window a current row, as a click would.
        grid.CurrentCell = grid.Rows(0).Cells(1)
        Ctl(Of TextBox)(f, "TOutputDir").Text = _out
        Return f
    End Function

    ''' <summary>Runs the chosen mode from the operations menu, answering its questions: no sign-in, no folder opened.</summary>
    Private Shared Sub Run(f As Form1)
        Using New Answerer()
            ' VB exposes a WithEvents control as a non-public property, so reflection reaches it.
            ' PerformClick runs the whole job synchronously, while the Answerer's timer closes
            ' each message box from inside its modal loop.
            CType(GetType(Form1).GetProperty("MenuOpRun", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f), ToolStripMenuItem).PerformClick()
        End Using
    End Sub

    Private Shared Sub Check(f As Form1, name As String, value As Boolean)
        Using New Answerer()
            ' Changing Checked can fire handlers that open message boxes, so even this needs an
            ' Answerer.
            Ctl(Of CheckBox)(f, name).Checked = value
        End Using
    End Sub

    Private Shared Function Ctl(Of T As Control)(f As Form, name As String) As T
        ' The search covers nested containers. If no control has the name, indexing (0) throws, so
        ' a renamed control fails the test at once.
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>While it lives, answers each message box the window opens: "No" where it asks, else "OK".</summary>
    Private Class Answerer
        Implements IDisposable
        ''' <summary>
        ''' This is a WinForms timer, so it ticks on the UI thread even while a modal box's message
        ''' loop is running.
        ''' </summary>
        Private ReadOnly _timer As New Timer With {.Interval = 100}
        Public Sub New()
            AddHandler _timer.Tick, Sub()
                                        ' The list is copied first because setting DialogResult
                                        ' closes the box, which changes OpenForms during the loop.
                                        For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(o) o.Modal).ToList()
                                            ' Removing "&" drops mnemonic markers, so "&No"
                                            ' compares as "No".
                                            Dim texts As String() = box.Controls.OfType(Of Button)().Select(Function(b) b.Text.Replace("&", "")).ToArray()
                                            ' Assigning DialogResult to a modal form closes it and
                                            ' returns that value to its caller.
                                            box.DialogResult = If(texts.Contains("No") OrElse texts.Contains("否"), DialogResult.No, DialogResult.OK)
                                        Next
                                    End Sub
            _timer.Start()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            _timer.Dispose()
        End Sub
    End Class

    Private Shared Function SizeOf(picture As String) As Size
        ' A Bitmap keeps its file open until disposed, and the picture folder must be deletable
        ' afterwards.
        Using b As New Bitmap(picture)
            Return b.Size
        End Using
    End Function

    Private Shared Function Tool(name As String, args As String) As String
        ' Redirecting output requires UseShellExecute = False.
        Dim info As New ProcessStartInfo(name, args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using p As Process = Process.Start(info)
            ' Standard output is read to the end before waiting, so the tool cannot stall on a
            ' full pipe.
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            ' A nonzero exit fails the test and shows the command along with its error output.
            Assert.True(p.ExitCode = 0, name & " " & args & ": " & p.StandardError.ReadToEnd())
            Return output
        End Using
    End Function

    Private Shared Function Duration(media As String) As Double
        ' ffprobe prints only the duration in seconds, such as "2.04". Parsing with the invariant
        ' culture keeps the decimal point valid in any locale.
        Return Double.Parse(Tool("ffprobe", "-v error -show_entries format=duration -of csv=p=0 """ & media & """").Trim(), Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Shared Function MakePdf(dir As String) As String
        ' The two drawings differ only in colour, and neither contains a QR code.
        Dim drawing1 As String = MakeDrawing(dir, "drawing1.png", Color.SteelBlue), drawing2 As String = MakeDrawing(dir, "drawing2.png", Color.DarkRed)
        Dim qr As String = Path.Combine(dir, "qr.png")
        Dim writer As New ZXing.BarcodeWriter With {.Format = ZXing.BarcodeFormat.QR_CODE,
            .Options = New ZXing.Common.EncodingOptions With {.Width = 150, .Height = 150, .Margin = 2}}
        Using b As Bitmap = writer.Write("http://example.com/qr")
            b.Save(qr, Imaging.ImageFormat.Png)
        End Using
        ' These are one-second sine tones at 440 Hz and 660 Hz; -y overwrites any existing file.
        Tool("ffmpeg", "-v error -y -f lavfi -i sine=f=440:d=1 """ & Path.Combine(dir, "a.mp3") & """")
        Tool("ffmpeg", "-v error -y -f lavfi -i sine=f=660:d=1 """ & Path.Combine(dir, "b.mp3") & """")

        Dim target As String = Path.Combine(dir, "sample.pdf")
        Using pdf As New PdfDocument()
            Dim page As PdfPage = pdf.AddPage()
            Using g As XGraphics = XGraphics.FromPdfPage(page)
                ' Each tuple holds file, x, y, width and height. The pictures sit left to right:
                ' drawing, QR code, drawing.
                For Each picture In {(drawing1, 50, 60, 160, 120), (qr, 250, 60, 150, 150), (drawing2, 420, 60, 160, 120)}
                    Using x As XImage = XImage.FromFile(picture.Item1)
                        g.DrawImage(x, picture.Item2, picture.Item3, picture.Item4, picture.Item5)
                    End Using
                Next
            End Using
            ' Text in Helvetica, a standard font that needs no embedding.
            Dim helvetica As PdfDictionary = Add(pdf, "/Type", "/Font", "/Subtype", "/Type1", "/BaseFont", "/Helvetica")
            Dim fonts As New PdfDictionary(pdf)
            fonts.Elements("/Helv") = helvetica.Reference
            page.Elements.GetDictionary("/Resources").Elements("/Font") = fonts
            ' The raw content stream holds two text objects, at heights 600 and 560, both drawn
            ' with the /Helv resource defined just above.
            page.Contents.AppendContent().CreateStream(System.Text.Encoding.ASCII.GetBytes(
                "BT /Helv 12 Tf 50 600 Td (Tel: 13812345678) Tj ET BT /Helv 12 Tf 50 560 Td (Site: http://example.com/page) Tj ET"))
            Dim annots As New PdfArray(pdf)
            Dim uri As PdfDictionary = Add(pdf, "/S", "/URI")
            uri.Elements("/URI") = New PdfString("http://example.com/page")
            Dim link As PdfDictionary = Add(pdf, "/Type", "/Annot", "/Subtype", "/Link")
            ' The rectangle covers the second text line, from x 80 onward, where the URL follows
            ' "Site: ".
            link.Elements("/Rect") = New PdfRectangle(New XPoint(80, 555), New XPoint(250, 572))
            link.Elements("/A") = uri
            annots.Elements.Add(link.Reference)
            ' Each sound: a screen annotation whose rendition action plays a media clip of an embedded file.
            Dim x0 As Integer = 50
            For Each sound As String In {"a.mp3", "b.mp3"}
                Dim spec As PdfDictionary = FileSpec(pdf, dir, sound)
                Dim clip As PdfDictionary = Add(pdf, "/Type", "/MediaClip", "/S", "/MCD")
                clip.Elements("/CT") = New PdfString("audio/mpeg") : clip.Elements("/D") = spec.Reference
                Dim rendition As PdfDictionary = Add(pdf, "/Type", "/Rendition", "/S", "/MR")
                rendition.Elements("/C") = clip.Reference
                Dim screen As PdfDictionary = Add(pdf, "/Type", "/Annot", "/Subtype", "/Screen")
                screen.Elements("/Rect") = New PdfRectangle(New XPoint(x0, 400), New XPoint(x0 + 40, 440))
                Dim action As PdfDictionary = Add(pdf, "/S", "/Rendition")
                ' /AN ties the action to its own screen annotation, and an /OP of 0 is the play
                ' operation.
                action.Elements("/R") = rendition.Reference : action.Elements("/AN") = screen.Reference
                action.Elements("/OP") = New PdfInteger(0)
                screen.Elements("/A") = action.Reference
                annots.Elements.Add(screen.Reference)
                x0 += 60
            Next
            ' The page ends up with three annotations: the link and the two screens.
            page.Elements("/Annots") = annots
            pdf.Save(target)
        End Using
        Return target
    End Function

    ''' <summary>The file specification of a file of dir, embedded in the PDF.</summary>
    Private Shared Function FileSpec(pdf As PdfDocument, dir As String, name As String) As PdfDictionary
        Dim embedded As PdfDictionary = Add(pdf, "/Type", "/EmbeddedFile")
        ' The stream holds the file's bytes as read from disk.
        embedded.CreateStream(File.ReadAllBytes(Path.Combine(dir, name)))
        Dim ef As New PdfDictionary(pdf)
        ef.Elements("/F") = embedded.Reference
        Dim spec As PdfDictionary = Add(pdf, "/Type", "/Filespec")
        ' /F and /UF both carry the plain name, while /EF points at the embedded stream.
        spec.Elements("/F") = New PdfString(name) : spec.Elements("/UF") = New PdfString(name) : spec.Elements("/EF") = ef
        Return spec
    End Function

    ''' <summary>An indirect dictionary holding the given name entries (key, value, key, value...).</summary>
    Private Shared Function Add(pdf As PdfDocument, ParamArray names As String()) As PdfDictionary
        Dim d As New PdfDictionary(pdf)
        ' Names are read in key and value pairs. An odd count reads past the end on the last key
        ' and throws.
        For i As Integer = 0 To names.Length - 1 Step 2
            d.Elements.SetName(names(i), names(i + 1))
        Next
        ' The dictionary is made indirect so that callers can use its Reference.
        pdf.Internals.AddObject(d)
        Return d
    End Function

    ''' <summary>A drawing (no QR code): a gradient with a disc, 160 x 120 pixels.</summary>
    Private Shared Function MakeDrawing(dir As String, name As String, colour As Color) As String
        Dim file As String = Path.Combine(dir, name)
        Using b As New Bitmap(160, 120)
            ' The gradient runs at 30 degrees from the given colour to orange over the whole 160 x
            ' 120 bitmap.
            Using g As Graphics = Graphics.FromImage(b), brush As New Drawing2D.LinearGradientBrush(New Rectangle(0, 0, 160, 120), colour, Color.Orange, 30.0F)
                g.FillRectangle(brush, 0, 0, 160, 120)
                ' The 80-pixel disc is centred at (80, 60), the middle of the bitmap.
                g.FillEllipse(Brushes.White, 40, 20, 80, 80)
            End Using
            b.Save(file, Imaging.ImageFormat.Png)
        End Using
        Return file
    End Function
End Class
