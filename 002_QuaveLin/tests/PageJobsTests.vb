Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

' The windows share QuaveLin's module state, and Mono's printer list (read by every window's load) is not safe
' across threads, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' QuaveLin's main window built in-process as the non-member start makes it, with a clock that answers the
''' modal boxes it opens the way a user would: message boxes (each text kept in Said), file dialogs (the next
''' name in Typed is typed in and Open/Save clicked) and the folder dialog (the next name in Typed, if any, is
''' chosen, and OK clicked); a Nothing next in Typed cancels either dialog.
''' </summary>
Friend NotInheritable Class QuaveWindow
    Implements IDisposable
    Public ReadOnly Form As QuaveLin.Form1
    Public ReadOnly Said As New List(Of String)
    Public ReadOnly Typed As New Queue(Of String)
    ''' <summary>The button pressed on a message box; by default "no" to the sign-in and to opening folders.</summary>
    Public Answer As Func(Of String, MessageBoxButtons, DialogResult) =
        Function(text, buttons) If(buttons = MessageBoxButtons.OK OrElse buttons = MessageBoxButtons.OKCancel, DialogResult.OK,
                                   If(buttons = MessageBoxButtons.RetryCancel, DialogResult.Cancel, DialogResult.No))
    Private WithEvents Clock As New Timer With {.Interval = 30}

    Public Sub New(Optional folder As String = Nothing)
        If folder IsNot Nothing Then SaveSetting("TordeLinTools", "Default", "PreFolder", folder)
        Form = New QuaveLin.Form1()
        Form.Show()
        Application.DoEvents()
        ' In-process the executable is the test host, so the program's folder (AppPath, where its load copies
        ' Convert.dll to Convert.exe) is set to the tests' folder, where QuaveLin.exe lies, as its own start makes it.
        Dim program As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)
        GetType(QuaveLin.Form1).Assembly.GetType("QuaveLin.通用").GetField("AppPath").SetValue(Nothing, program)
        File.Copy(program & "/Convert.dll", program & "/Convert.exe", True)
        Clock.Start()
    End Sub

    Public Function Ctl(Of T As Control)(name As String) As T
        Return CType(Form.Controls.Find(name, True)(0), T)
    End Function

    Public ReadOnly Property Grid As DataGridView
        Get
            Return Ctl(Of DataGridView)("PageGrid")
        End Get
    End Property

    ''' <summary>Runs one of the window's event handlers (a menu item's or a button's Click) as the event would.</summary>
    Public Sub Run(handler As String, Optional e As EventArgs = Nothing, Optional sender As Object = Nothing)
        Dim m As MethodInfo = GetType(QuaveLin.Form1).GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        m.Invoke(Form, New Object() {If(sender, Form), If(e, EventArgs.Empty)})
        Application.DoEvents()
    End Sub

    ''' <summary>Puts files in the list as "add files" does, through its file dialog.</summary>
    Public Sub AddFiles(ParamArray files As String())
        Typed.Enqueue(String.Join(" ", files.Select(Function(f) """" & f & """")))
        Run("MenuSubAddFiles_Click")
    End Sub

    Private Shared Function Field(o As Object, name As String) As Object
        Dim t As Type = o.GetType()
        While t IsNot Nothing
            Dim fi As FieldInfo = t.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            If fi IsNot Nothing Then Return fi.GetValue(o)
            t = t.BaseType
        End While
        Return Nothing
    End Function

    Private Sub Clock_Tick(sender As Object, e As EventArgs) Handles Clock.Tick
        For Each open As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If open Is Form OrElse Not open.Visible Then Continue For
            Select Case open.GetType().Name
                Case "MessageBoxForm"
                    Dim text As String = CStr(Field(open, "msgbox_text"))
                    Said.Add(text)
                    open.DialogResult = Answer(text, CType(Field(open, "msgbox_buttons"), MessageBoxButtons))
                Case "DialogForm"
                    Dim dialog As Object = Field(open, "owner")
                    If Typed.Count > 0 AndAlso Typed.Peek() Is Nothing Then
                        Typed.Dequeue() : CType(Field(dialog, "cancelButton"), Button).PerformClick()
                    ElseIf TypeOf dialog Is FileDialog Then
                        CType(Field(dialog, "fileNameComboBox"), ComboBox).Text = Typed.Dequeue()
                        CType(Field(dialog, "openSaveButton"), Button).PerformClick()
                    ElseIf TypeOf dialog Is FolderBrowserDialog Then
                        If Typed.Count > 0 Then CType(dialog, FolderBrowserDialog).SelectedPath = Typed.Dequeue()
                        CType(Field(dialog, "okButton"), Button).PerformClick()
                    End If
            End Select
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Clock.Stop()
        Form.Dispose()
    End Sub
End Class

''' <summary>PDFs made for the runs, and what pdfinfo reads back from the PDFs written.</summary>
Friend Module PdfFiles
    ''' <summary>A new empty folder for one run.</summary>
    Public Function NewFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "quave-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>Writes a PDF whose page i is widths(i) x 400 points with a black band (none when the width
    ''' ends in 5: a blank page), so each page is known by its width.</summary>
    Public Function MakePdf(file As String, ParamArray widths As Integer()) As String
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        Using pdf As New PdfDocument()
            For Each w As Integer In widths
                Dim page As PdfPage = pdf.AddPage()
                page.Width = PdfSharp.Drawing.XUnit.FromPoint(w) : page.Height = PdfSharp.Drawing.XUnit.FromPoint(400)
                If w Mod 10 <> 5 Then
                    Using g As XGraphics = XGraphics.FromPdfPage(page)
                        g.DrawRectangle(XBrushes.Black, 0, 150, w, 100)
                    End Using
                End If
            Next
            pdf.Save(file)
        End Using
        Return file
    End Function

    ''' <summary>Each page's (width, height, rotation, crop box) as pdfinfo prints them.</summary>
    Public Function Pages(file As String) As List(Of (W As Double, H As Double, Rot As Integer, Crop As String))
        Dim info As String = Tool("pdfinfo", "-f 1 -l 9999 -box """ & file & """")
        Dim result As New List(Of (W As Double, H As Double, Rot As Integer, Crop As String))
        For Each m As Match In Regex.Matches(info, "Page +(\d+) size: +([\d.]+) x ([\d.]+) pts")
            Dim n As String = m.Groups(1).Value
            result.Add((Double.Parse(m.Groups(2).Value), Double.Parse(m.Groups(3).Value),
                        Integer.Parse(Regex.Match(info, "Page +" & n & " rot: +(\d+)").Groups(1).Value),
                        Regex.Replace(Regex.Match(info, "Page +" & n & " CropBox: +([-\d. ]+)").Groups(1).Value.Trim(), " +", " ")))
        Next
        Return result
    End Function

    ''' <summary>The page widths of a PDF, in order, which name the made pages.</summary>
    Public Function Widths(file As String) As Double()
        Return Pages(file).Select(Function(p) p.W).ToArray()
    End Function

    Public Function Tool(name As String, args As String) As String
        Using p As Process = Process.Start(New ProcessStartInfo(name, args) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim text As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return text
        End Using
    End Function
End Module

<Collection("QuaveLin window")>
Public Class PageJobsTests
    Private Shared Function Setup(op As Integer, output As String, ParamArray files As String()) As QuaveWindow
        Dim w As New QuaveWindow()
        w.Ctl(Of ComboBox)("CmbFunction").SelectedIndex = 3
        w.Ctl(Of ComboBox)("CmbPageHandle").SelectedIndex = op
        w.Ctl(Of TextBox)("TOutputDir").Text = output
        w.AddFiles(files)
        Return w
    End Function

    ''' <summary>Extract (1) and delete (2): chosen ranges, blank pages; a non-member's run stops after 6 pages.</summary>
    <Fact>
    Public Sub ExtractAndDeletePages()
        Dim dir As String = NewFolder(), o1 As String = NewFolder(), o2 As String = NewFolder(), o3 As String = NewFolder()
        Dim doc As String = MakePdf(dir & "/doc.pdf", 300, 310, 320, 330, 345, 350, 360, 370), bad As String = dir & "/bad.pdf"
        File.WriteAllText(bad, "not a pdf")
        Using w As QuaveWindow = Setup(1, o1, doc, bad)
            w.Ctl(Of TextBox)("TPdfToImagesRange").Text = "2-3,6"
            w.Run("CmdPagesHandle_Click")
            Assert.Equal({310.0, 320, 350}, Widths(o1 & "/doc.pdf"))
            Assert.False(File.Exists(o1 & "/bad.pdf"))   ' a listed file that does not open gets nothing
            w.Ctl(Of TextBox)("TPdfToImagesRange").Text = "1-0"
            w.Ctl(Of TextBox)("TOutputDir").Text = o2
            w.Run("CmdPagesHandle_Click")
            Assert.Equal({300.0, 310, 320, 330, 345, 350}, Widths(o2 & "/doc.pdf"))
        End Using
        Using w As QuaveWindow = Setup(2, o3, doc)
            w.Ctl(Of TextBox)("TPdfToImagesRange").Text = "2-3,6"
            w.Run("CmdPagesHandle_Click")
            Assert.Equal({300.0, 330, 345, 360, 370}, Widths(o3 & "/doc.pdf"))
            w.Ctl(Of ComboBox)("CmbSplitPdf").SelectedIndex = 5   ' blank pages
            w.Ctl(Of TextBox)("TOutputDir").Text = o1
            w.Run("CmdPagesHandle_Click")
            Assert.Equal({300.0, 310, 320, 330, 350, 360, 370}, Widths(o1 & "/doc.pdf"))
        End Using
    End Sub

    ''' <summary>
    ''' Split (3): by ranges, every n pages (the last short group comes from Extract raising), horizontal
    ''' strips as crop boxes, and rows × columns.
    ''' </summary>
    <Fact>
    Public Sub SplitPages()
        Dim dir As String = NewFolder(), out As String = NewFolder()
        Dim doc As String = MakePdf(dir & "/doc.pdf", 300, 310, 320, 330, 340, 350, 360, 370)
        Using w As QuaveWindow = Setup(3, out, doc)
            Dim mode As ComboBox = w.Ctl(Of ComboBox)("CmbSplitPdf"), range As TextBox = w.Ctl(Of TextBox)("TPdfToImagesRange"), n As NumericUpDown = w.Ctl(Of NumericUpDown)("NPdfSplitN")
            range.Text = "1-2,5-6"
            w.Run("CmdPagesHandle_Click")
            Assert.Equal({300.0, 310}, Widths(out & "/doc/doc-1--2.pdf"))
            Assert.Equal({340.0, 350}, Widths(out & "/doc/doc-5--6.pdf"))
            mode.SelectedIndex = 4 : n.Value = 3
            w.Run("CmdPagesHandle_Click")
            Assert.Equal({330.0, 340, 350}, Widths(out & "/doc/doc-4--6.pdf"))
            Assert.Equal({360.0, 370}, Widths(out & "/doc/doc-7--8.pdf"))
            mode.SelectedIndex = 7 : n.Value = 1 : range.Text = "1-2"
            w.Run("CmdPagesHandle_Click")
            Assert.Equal({(300.0, "0.00 200.00 300.00 400.00"), (300.0, "0.00 0.00 300.00 200.00"), (310.0, "0.00 200.00 310.00 400.00"), (310.0, "0.00 0.00 310.00 200.00")},
                         Pages(out & "/doc.pdf").Select(Function(p) (p.W, p.Crop)))
            mode.SelectedIndex = 9 : n.Value = 2 : w.Ctl(Of NumericUpDown)("NPdfSplitCol").Value = 2 : range.Text = "3"
            w.Run("CmdPagesHandle_Click")
            Assert.Equal({"0.00 200.00 160.00 400.00", "160.00 200.00 320.00 400.00", "0.00 0.00 160.00 200.00", "160.00 0.00 320.00 200.00"},
                         Pages(out & "/doc.pdf").Select(Function(p) p.Crop))
        End Using
    End Sub

    ''' <summary>
    ''' Insert (4), replace (5) and copy (6): the chosen pages 2-3 of a source file go in front of the pages,
    ''' after each page (half the pages for a non-member) and in place of pages 5-6; pages are doubled, or a
    ''' range copied to the end.
    ''' </summary>
    <Fact>
    Public Sub InsertReplaceAndCopyPages()
        Dim dir As String = NewFolder(), out As String = NewFolder()
        Dim doc As String = MakePdf(dir & "/doc.pdf", 300, 310, 320, 330, 340, 350)
        Dim src As String = MakePdf(dir & "/src.pdf", 500, 510, 520, 530)
        Using w As QuaveWindow = Setup(4, out, doc)
            w.Typed.Enqueue(src)
            w.Run("LScrPdfFrom_DoubleClick")
            w.Ctl(Of NumericUpDown)("NPdfInsertStart").Value = 2 : w.Ctl(Of NumericUpDown)("NPdfInsertEnd").Value = 3
            w.Ctl(Of ComboBox)("CmbPdfInsert").SelectedIndex = 1
            w.Run("CmdPagesHandle_Click")
            Assert.Equal({510.0, 520, 300, 310, 320, 330, 340, 350}, Widths(out & "/doc.pdf"))
            w.Ctl(Of ComboBox)("CmbPdfInsert").SelectedIndex = 4
            w.Run("CmdPagesHandle_Click")
            Assert.Equal({300.0, 310, 320, 510, 520, 330, 510, 520, 340, 510, 520, 350, 510, 520}, Widths(out & "/doc.pdf"))

            w.Ctl(Of ComboBox)("CmbPageHandle").SelectedIndex = 5
            w.Ctl(Of NumericUpDown)("NPdfInsertStart").Value = 2 : w.Ctl(Of NumericUpDown)("NPdfInsertEnd").Value = 3
            w.Ctl(Of TextBox)("TPdfToImagesRange").Text = "5-6"
            w.Run("CmdPagesHandle_Click")
            Assert.Equal({300.0, 310, 320, 330, 510, 520}, Widths(out & "/doc.pdf"))

            w.Ctl(Of ComboBox)("CmbPageHandle").SelectedIndex = 6
            w.Run("CmdPagesHandle_Click")
            Assert.Equal({300.0, 310, 310, 320, 320, 330, 330, 340, 340, 350, 350}, Widths(out & "/doc.pdf"))
            w.Ctl(Of ComboBox)("CmbPageCopy").SelectedIndex = 1
            w.Ctl(Of TextBox)("TPdfToImagesRange").Text = "2+3+2+0"
            w.Run("CmdPagesHandle_Click")
            Assert.Equal({300.0, 310, 320, 330, 340, 350, 310, 320, 310, 320}, Widths(out & "/doc.pdf"))
        End Using
    End Sub

    ''' <summary>
    ''' Rotate (7): odd pages one way, all pages the other, and any angle by drawing each page turned (half the
    ''' pages for a non-member); the angle box shows the turned first page as a preview.
    ''' </summary>
    <Fact>
    Public Sub RotatePages()
        Dim dir As String = NewFolder(), out As String = NewFolder()
        Dim doc As String = MakePdf(dir & "/doc.pdf", 300, 310, 320, 330)
        Using w As QuaveWindow = Setup(7, out, doc)
            Dim mode As ComboBox = w.Ctl(Of ComboBox)("CmbPdfPageRotate")
            mode.SelectedIndex = 8
            w.Run("CmdPagesHandle_Click")
            Assert.Equal({270, 0, 270, 0}, Pages(out & "/doc/doc.pdf").Select(Function(p) p.Rot))
            mode.SelectedIndex = 9
            w.Run("CmdPagesHandle_Click")
            Assert.Equal({90, 0, 90, 0}, Pages(out & "/doc/doc.pdf").Select(Function(p) p.Rot))
            mode.SelectedIndex = 1
            w.Run("CmdPagesHandle_Click")
            Assert.Equal({90, 90, 90, 0}, Pages(out & "/doc/doc.pdf").Select(Function(p) p.Rot))

            w.Answer = Function(text, buttons) If(text.Contains("仍然启用本模式吗"), DialogResult.Yes, DialogResult.No)
            w.Ctl(Of CheckBox)("ChRotateAnyAngle").Checked = True
            w.Ctl(Of NumericUpDown)("NPdfPageRotate").Value = 30
            Dim preview As PictureBox = w.Ctl(Of PictureBox)("PicPre")
            Assert.True(preview.Visible)
            Assert.Equal(New Drawing.Size(460, 496), preview.Image.Size)   ' 300 x 400 turned 30 degrees
            w.Run("CmdPagesHandle_Click")
            Assert.Equal({(690.0, 745.0, 0), (703.0, 752.0, 0), (716.0, 760.0, 0)}, Pages(out & "/doc/doc.pdf").Select(Function(p) (p.W, p.H, p.Rot)))
        End Using
    End Sub

    ''' <summary>
    ''' To images (0): every page a picture at 1.5 times its size; trimmed to the drawn part and merged back
    ''' into a PDF; a range of pages cut into 2 x 2 tiles. A non-member gets half the pages.
    ''' </summary>
    <Fact>
    Public Sub PagesToImages()
        Dim dir As String = NewFolder(), out As String = NewFolder()
        Dim doc As String = MakePdf(dir & "/doc.pdf", 300, 310, 320, 330)
        Dim size = Function(f As String)
                       Using b As New Drawing.Bitmap(f)
                           Return b.Size
                       End Using
                   End Function
        Using w As QuaveWindow = Setup(0, out, doc)
            w.Run("CmdPagesHandle_Click")
            Assert.Equal({"doc-1.jpg", "doc-2.jpg", "doc-3.jpg"}, Directory.GetFiles(out & "/doc").Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
            Assert.Equal(New Drawing.Size(465, 600), size(out & "/doc/doc-2.jpg"))

            w.Ctl(Of ComboBox)("CmbPdfToImageType").SelectedIndex = 1   ' png
            w.Ctl(Of CheckBox)("ChAutoTrim").Checked = True
            w.Ctl(Of CheckBox)("ChTrimAndMerger").Checked = True
            w.Run("CmdPagesHandle_Click")
            Assert.Equal(New Drawing.Size(465, 150), size(out & "/doc/doc-2.png"))
            Assert.Equal({(450.0, 150.0), (465.0, 150.0), (480.0, 150.0)}, Pages(out & "/doc.pdf").Select(Function(p) (p.W, p.H)))

            w.Ctl(Of CheckBox)("ChAutoTrim").Checked = False
            w.Ctl(Of CheckBox)("ChPdfToImagesAll").Checked = False
            w.Ctl(Of ComboBox)("CmbSplitPdf").SelectedIndex = 7
            w.Ctl(Of NumericUpDown)("NPdfSplitN").Value = 1 : w.Ctl(Of NumericUpDown)("NPdfSplitCol").Value = 1
            w.Ctl(Of TextBox)("TPdfToImagesRange").Text = "4"
            w.Run("CmdPagesHandle_Click")
            For Each tile As String In {"1×1", "1×2", "2×1", "2×2"}
                Assert.Equal(New Drawing.Size(248, 300), size(out & "/doc/doc-4-(" & tile & ").png"))
            Next
            Assert.False(File.Exists(out & "/doc/doc-4.png"))
        End Using
    End Sub
End Class
