Imports System.Drawing
Imports System.IO
Imports System.IO.Compression
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' The convert mode (CmbFunction 5) run from the window's Run menu as a non-member, a test a target group,
''' each reading back what was written: text, page counts, pictures, and a video's length and frames.
''' </summary>
<Collection("QuaveLin window")>
Public Class ConvertJobsTests
    ''' <summary>Picks convert mode and the target, lists the files and names the output folder.</summary>
    Private Shared Sub Prepare(w As QuaveWindow, target As Integer, out As String, ParamArray files As String())
        w.Ctl(Of ComboBox)("CmbFunction").SelectedIndex = 5
        w.Ctl(Of ComboBox)("CmbPdfConvertTo").SelectedIndex = target   ' clears the list
        If target = 8 Then
            ' Rows as the add dialog writes them: Mono's dialog, given several picture names, now and then hangs on Open.
            For Each f As String In files
                w.Grid.Rows.Add("√", Path.GetFileNameWithoutExtension(f), Path.GetExtension(f).Substring(1), Path.GetDirectoryName(f))
            Next
        Else
            OpenInEmptyFolder(w)
            w.AddFiles(files)
        End If
        w.Ctl(Of TextBox)("TOutputDir").Text = out
    End Sub

    ''' <summary>Opens the window's file dialog in an empty folder, where the names are typed in full: Mono's dialog draws
    ''' thumbnails of the pictures it lists on a thread, and Open clicked before they are done can hang on it.</summary>
    Private Shared Sub OpenInEmptyFolder(w As QuaveWindow)
        CType(GetType(QuaveLin.Form1).GetProperty("FileOpen", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(w.Form), OpenFileDialog).InitialDirectory = NewFolder()
    End Sub

    ''' <summary>PDF to docx, doc and txt: a non-member keeps the pages before the last half (1 of 4).</summary>
    <Fact>
    Public Sub PdfToWordAndText()
        Dim dir As String = NewFolder(), out As String = NewFolder()
        Dim src As String = MakeTextPdf(dir & "/four.pdf", 4)
        Using w As New QuaveWindow()
            For Each target As Integer In {1, 2, 3}
                Prepare(w, target, out, src)
                w.Run("MenuOpRun_Click")
                Assert.Equal("Ok!", w.Grid.Rows(0).Cells(8).Value)
            Next
            Assert.Contains("转换完毕", w.Said.Last())
        End Using
        Dim parts As String = NewFolder()
        ZipFile.ExtractToDirectory(out & "/four.docx", parts)
        Dim docx As String = Regex.Replace(File.ReadAllText(parts & "/word/document.xml"), "<[^>]+>", " ")
        Assert.Contains("Page 1", docx)
        Assert.DoesNotContain("Page 2", docx)
        Dim doc As Byte() = File.ReadAllBytes(out & "/four.doc")   ' its text is stored as 8-bit or UTF-16 characters
        Assert.Equal(&HE011CFD0UI, BitConverter.ToUInt32(doc, 0))   ' an OLE compound file
        Assert.Contains("Page 1", Encoding.GetEncoding(28591).GetString(doc) & Encoding.Unicode.GetString(doc))
        Assert.DoesNotContain("Page 2", Encoding.GetEncoding(28591).GetString(doc) & Encoding.Unicode.GetString(doc))
        Dim txt As String = File.ReadAllText(out & "/four.txt")
        Assert.Contains("Page 1", txt)
        Assert.DoesNotContain("Page 2", txt)
    End Sub

    ''' <summary>PDF to a PDF of page pictures, saved to the output folder: a non-member's stops past half the pages.</summary>
    <Fact>
    Public Sub PdfToImagePdf()
        Dim dir As String = NewFolder(), out As String = NewFolder()
        Dim src As String = MakeTextPdf(dir & "/four.pdf", 4), note As String = dir & "/note.txt"
        File.WriteAllText(note, "note")
        File.WriteAllText(dir & "/bad.pdf", "not a pdf")
        Using w As New QuaveWindow()
            Prepare(w, 4, out, src, note, dir & "/bad.pdf")
            w.Ctl(Of CheckBox)("ChSaveAs").Checked = True
            w.Run("MenuOpRun_Click")
        End Using
        Assert.False(File.Exists(out & "/note.pdf") Or File.Exists(out & "/bad.pdf"))   ' a listed file that is no PDF, or does not open, gets no other file's pages
        Assert.Equal(4, Pages(src).Count)   ' the source is kept
        Dim images As String() = Tool("pdfimages", "-list """ & out & "/four.pdf""").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Skip(2).ToArray()
        ' Pages 1 to 3 as pictures of the page size at 72 dpi, then the page it stopped at as it was.
        Assert.All(images, Sub(l) Assert.Matches("^\s+\d+\s+\d+\s+image\s+612\s+792 ", l))
        Assert.Equal({"1", "2", "3"}, images.Select(Function(l) l.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)(0)))
        Assert.Equal(4, Pages(out & "/four.pdf").Count)
        Assert.Equal("", Tool("pdftotext", "-l 3 """ & out & "/four.pdf"" -").Trim(ChrW(12), " "c, ChrW(10)))
        Assert.Equal("Page 3", Tool("pdftotext", "-f 4 """ & out & "/four.pdf"" -").Trim(ChrW(12), " "c, ChrW(10)))
    End Sub

    ''' <summary>PDF to MP4 with a picture logo (shrunk to 600 pixels when picked) and a text logo in a picked colour:
    ''' a second of video a page; a non-member's stops past half the pages.</summary>
    <Fact>
    Public Sub PdfToMp4WithLogos()
        Dim dir As String = NewFolder(), out As String = NewFolder()
        Dim src As String = MakeTextPdf(dir & "/four.pdf", 4)
        Dim logo As String = MakePicture(dir & "/logo.png", 1200, 300, Color.Red)
        Using w As New QuaveWindow()
            Prepare(w, 5, out, src)
            w.Ctl(Of NumericUpDown)("NPdfPlayTime").Value = 1
            w.Typed.Enqueue(logo)
            OpenInEmptyFolder(w)
            w.Ctl(Of CheckBox)("ChLogo").Checked = True   ' the logo picker: too big, "No" shrinks it
            Assert.Contains("600x600", w.Said.Last())
            Dim shrunk As String = w.Ctl(Of Label)("LLogoFile").Text
            Using p As New Bitmap(shrunk)
                Assert.Equal(New Size(600, 150), p.Size)
            End Using
            w.Ctl(Of CheckBox)("ChTextLogo").Checked = True
            CType(GetType(QuaveLin.Form1).GetProperty("CD", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(w.Form), ColorDialog).Color = Color.Blue
            Using New ColourDialogOk()
                w.Run("PColor_DoubleClick")
            End Using
            Assert.Equal(Color.Blue.ToArgb(), w.Ctl(Of Control)("PColor").BackColor.ToArgb())
            ' The video size box left empty gets the default width and height.
            w.Ctl(Of TextBox)("TVideoSize").Text = ""
            w.Run("TVideoSize_Validating", New ComponentModel.CancelEventArgs())
            Assert.Equal("880x1280", w.Ctl(Of TextBox)("TVideoSize").Text)
            w.Run("MenuOpRun_Click")
        End Using
        Dim video As String = out & "/four.mp4"
        Dim probe As String = Tool("ffprobe", "-v error -show_entries stream=codec_type,width,height:format=duration -of default=nw=1 """ & video & """")
        Assert.Contains("codec_type=video", probe)
        Assert.Contains("width=612", probe)
        Assert.Contains("height=792", probe)
        Dim seconds As Double = Double.Parse(Regex.Match(probe, "duration=([\d.]+)").Groups(1).Value, Globalization.CultureInfo.InvariantCulture)
        Assert.InRange(seconds, 2.9, 3.3)   ' pages 1 to 3
        Tool("ffmpeg", "-v error -y -i """ & video & """ -frames:v 1 """ & dir & "/frame.png""")
        Using frame As New Bitmap(dir & "/frame.png")
            Dim c As Color = frame.GetPixel(100, 120)   ' the logo at the top left, from (10, 10)
            Assert.True(c.R > 200 And c.G < 60 And c.B < 60, c.ToString())
            Dim blue As Integer = 0   ' the text at the top right
            For x As Integer = 306 To 601
                For y As Integer = 10 To 50
                    Dim p As Color = frame.GetPixel(x, y)
                    If p.B > 150 And p.R < 90 And p.G < 90 Then blue += 1
                Next
            Next
            Assert.True(blue > 200, blue & " blue pixels")
            Dim band As Color = frame.GetPixel(300, 792 - 350)   ' the page's grey band
            Assert.InRange(CInt(band.G), 100, 160)
        End Using
    End Sub

    ''' <summary>Word and text documents to PDF, read back by pdftotext.</summary>
    <Fact>
    Public Sub WordAndTextToPdf()
        Dim dir As String = NewFolder(), out As String = NewFolder()
        Dim docx As String = MakeDocx(dir & "/letter.docx", "Dear reader", "Second paragraph")
        File.WriteAllText(dir & "/notes.txt", "First line" & vbCrLf & "第二行", New UTF8Encoding(False))
        File.WriteAllText(dir & "/gone.docx", "")
        Using w As New QuaveWindow()
            Prepare(w, 6, out, docx, dir & "/gone.docx")
            File.Delete(dir & "/gone.docx")
            w.Run("MenuOpRun_Click")
            ' A document that does not load is not reported done.
            Assert.Equal("Ok!", w.Grid.Rows(0).Cells(8).Value)
            Assert.NotEqual("Ok!", w.Grid.Rows(1).Cells(8).Value)
            Prepare(w, 7, out, dir & "/notes.txt")
            w.Run("MenuOpRun_Click")
        End Using
        Dim letter As String = Tool("pdftotext", """" & out & "/letter.pdf"" -")
        Assert.Contains("Dear reader", letter)
        Assert.Contains("Second paragraph", letter)
        Dim notes As String = Tool("pdftotext", """" & out & "/notes.pdf"" -")
        Assert.Contains("First line", notes)
        Assert.Contains("第二行", notes)
        Assert.Single(Pages(out & "/notes.pdf"))
    End Sub

    ''' <summary>Pictures laid out 1 x 2 on the canvas, a page a pair, a non-member's first four only; then a
    ''' three-page TIFF to a three-page PDF.</summary>
    <Fact>
    Public Sub PicturesAndTiffToPdf()
        Dim dir As String = NewFolder(), out As String = NewFolder()
        Dim colours As Color() = {Color.Red, Color.Lime, Color.Blue, Color.Yellow, Color.Magenta}
        Dim pictures As String() = colours.Select(Function(c, i) MakePicture(dir & "/p" & i & ".png", 300, 200, c)).ToArray()
        Using w As New QuaveWindow()
            Prepare(w, 8, out, pictures)
            w.Ctl(Of NumericUpDown)("NImgCoupleCol").Value = 2
            w.Run("MenuOpRun_Click")
            Dim tiff As String = dir & "/three.tif"
            Tool("convert", """" & pictures(0) & """ """ & pictures(1) & """ """ & pictures(2) & """ """ & tiff & """")
            Prepare(w, 9, out, tiff)
            w.Run("MenuOpRun_Click")
        End Using
        Assert.Equal({"three.pdf", "我的图片先排版再转Pdf-1.pdf", "我的图片先排版再转Pdf-2.pdf"}, Directory.GetFiles(out).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal))
        ' Each laid-out page is the 1654 x 2340 canvas; the pictures sit centred in the left and right halves.
        For page As Integer = 1 To 2
            Dim pdf As String = out & "/我的图片先排版再转Pdf-" & page & ".pdf"
            Assert.Equal({(1654.0, 2340.0)}, Pages(pdf).Select(Function(p) (p.W, p.H)))
            Tool("pdftoppm", "-r 7.2 -png """ & pdf & """ """ & dir & "/page" & page & """")
            Using shot As New Bitmap(dir & "/page" & page & "-1.png")
                Assert.Equal(colours((page - 1) * 2).ToArgb(), Near(shot.GetPixel(41, 117)).ToArgb())
                Assert.Equal(colours((page - 1) * 2 + 1).ToArgb(), Near(shot.GetPixel(124, 117)).ToArgb())
                Assert.Equal(Color.White.ToArgb(), Near(shot.GetPixel(82, 40)).ToArgb())
            End Using
        Next
        Assert.Equal({300.0, 300.0, 300.0}, Widths(out & "/three.pdf"))
        Assert.Equal(3, Tool("pdfimages", "-list """ & out & "/three.pdf""").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Length - 2)
    End Sub

    ''' <summary>A colour's channels rounded to 0 or 255, as the pictures' pure colours come back from JPEG and scaling.</summary>
    Private Shared Function Near(c As Color) As Color
        Return Color.FromArgb(If(c.R > 127, 255, 0), If(c.G > 127, 255, 0), If(c.B > 127, 255, 0))
    End Function
End Class

''' <summary>The files the conversions start from.</summary>
Friend Module ConvertFiles
    ''' <summary>A PDF of 612 x 792-point pages, page i saying "Page i" in Helvetica above a grey band.</summary>
    Public Function MakeTextPdf(name As String, pages As Integer) As String
        Dim objects As New List(Of String) From {"<< /Type /Catalog /Pages 2 0 R >>", "", "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>"}
        Dim kids As New List(Of String)
        For i As Integer = 1 To pages
            Dim content As String = "0.5 g 0 300 612 100 re f 0 g BT /F1 36 Tf 72 600 Td (Page " & i & ") Tj ET"
            objects.Add("<< /Length " & content.Length & " >>" & vbLf & "stream" & vbLf & content & vbLf & "endstream")
            objects.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 612 792] /Resources << /Font << /F1 3 0 R >> >> /Contents " & objects.Count & " 0 R >>")
            kids.Add(objects.Count & " 0 R")
        Next
        objects(1) = "<< /Type /Pages /Kids [" & String.Join(" ", kids) & "] /Count " & pages & " >>"
        Dim pdf As New StringBuilder("%PDF-1.4" & vbLf), offsets As New List(Of Integer)
        For i As Integer = 0 To objects.Count - 1
            offsets.Add(pdf.Length)
            pdf.Append(i + 1 & " 0 obj" & vbLf & objects(i) & vbLf & "endobj" & vbLf)
        Next
        Dim xref As Integer = pdf.Length
        pdf.Append("xref" & vbLf & "0 " & objects.Count + 1 & vbLf & "0000000000 65535 f " & vbLf)
        For Each o As Integer In offsets
            pdf.Append(o.ToString("D10") & " 00000 n " & vbLf)
        Next
        pdf.Append("trailer" & vbLf & "<< /Size " & objects.Count + 1 & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
        File.WriteAllText(name, pdf.ToString(), Encoding.ASCII)
        Return name
    End Function

    ''' <summary>A PNG picture of one colour, drawn by ImageMagick.</summary>
    Public Function MakePicture(name As String, width As Integer, height As Integer, colour As Color) As String
        Tool("convert", String.Format("-size {0}x{1} xc:#{2:X2}{3:X2}{4:X2} PNG24:""{5}""", width, height, colour.R, colour.G, colour.B, name))
        Return name
    End Function

    ''' <summary>A Word document holding the paragraphs.</summary>
    Public Function MakeDocx(name As String, ParamArray paragraphs As String()) As String
        Dim parts As String = NewFolder()
        Directory.CreateDirectory(parts & "/_rels") : Directory.CreateDirectory(parts & "/word")
        File.WriteAllText(parts & "/[Content_Types].xml", "<?xml version=""1.0"" encoding=""UTF-8""?><Types xmlns=""http://schemas.openxmlformats.org/package/2006/content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Default Extension=""xml"" ContentType=""application/xml""/><Override PartName=""/word/document.xml"" ContentType=""application/vnd.openxmlformats-officedocument.wordprocessingml.document.main+xml""/></Types>")
        File.WriteAllText(parts & "/_rels/.rels", "<?xml version=""1.0"" encoding=""UTF-8""?><Relationships xmlns=""http://schemas.openxmlformats.org/package/2006/relationships""><Relationship Id=""rId1"" Type=""http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument"" Target=""word/document.xml""/></Relationships>")
        File.WriteAllText(parts & "/word/document.xml", "<?xml version=""1.0"" encoding=""UTF-8""?><w:document xmlns:w=""http://schemas.openxmlformats.org/wordprocessingml/2006/main""><w:body>" &
            String.Concat(paragraphs.Select(Function(p) "<w:p><w:r><w:t>" & p & "</w:t></w:r></w:p>")) & "</w:body></w:document>")
        ZipFile.CreateFromDirectory(parts, name)
        Return name
    End Function
End Module

''' <summary>While it lives, clicks OK on the window's colour dialog, which keeps the colour it was opened with.</summary>
Friend NotInheritable Class ColourDialogOk
    Implements IDisposable
    Private WithEvents Clock As New Timer With {.Interval = 30}

    Public Sub New()
        Clock.Start()
    End Sub

    Private Sub Clock_Tick(sender As Object, e As EventArgs) Handles Clock.Tick
        Const Hidden As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
        For Each open As Form In Application.OpenForms.Cast(Of Form)().ToList()
            Dim owner As FieldInfo = open.GetType().GetField("owner", Hidden)
            Dim dialog As ColorDialog = If(owner Is Nothing, Nothing, TryCast(owner.GetValue(open), ColorDialog))
            If dialog IsNot Nothing AndAlso open.Visible Then CType(GetType(ColorDialog).GetField("okButton", Hidden).GetValue(dialog), Button).PerformClick()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Clock.Stop()
    End Sub
End Class
