Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO

''' <summary>
''' Mode 4 (print) run from the main window as the non-member start makes it, on the cups-pdf printers that
''' 002_QuaveLin/start-printer.sh sets up: PDF writes each job it gets as a PDF under ~/PDF, PDF2 under ~/PDF2, a job's
''' copies as its pages over again. The list is filled as "add files" fills it, Grp4 is set as a user sets it and the
''' menu's run is clicked; a clock answers the message boxes (the sign-in "no", the others as Answer says) and takes
''' the steps put in During, each once, while the run goes on.
''' </summary>
<Collection("QuaveLin window")>
Public Class PrintJobsTests
    Private Shared ReadOnly Home As String = Environment.GetEnvironmentVariable("HOME")

    Private NotInheritable Class PrintWindow
        Implements IDisposable
        Public ReadOnly Form As New QuaveLin.Form1()
        Public Answer As DialogResult = DialogResult.No
        Public ReadOnly During As New Queue(Of Func(Of Boolean))
        Private WithEvents Clock As New Timer With {.Interval = 50}, Stepper As New Timer With {.Interval = 50}
        Private Deadline As Date = Date.MaxValue

        Public Sub New(printer As String, ParamArray files As String())
            Form.Show()
            Application.DoEvents()
            ' In-process the executable is the test host, so the program's folder (AppPath, where it writes PrintPdf.pdf
            ' and finds the print helper) is set to the tests' folder, where QuaveLin.exe lies. The helper's .exe, which
            ' the program makes from its .dll when it is missing, is made afresh from the one just built.
            Dim program As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)
            GetType(QuaveLin.Form1).Assembly.GetType("QuaveLin.通用").GetField("AppPath").SetValue(Nothing, program)
            File.Delete(program & "/YCBackPrintController.exe")
            Clock.Start()
            Stepper.Start()
            Ctl(Of ComboBox)("CmbFunction").SelectedIndex = 4
            Ctl(Of ComboBox)("CmbPrinters").SelectedItem = printer
            For Each f As String In files
                Grid.Rows.Add("√", Path.GetFileNameWithoutExtension(f), "pdf", Path.GetDirectoryName(f))
            Next
        End Sub

        Public Function Ctl(Of T As Control)(name As String) As T
            Return CType(Form.Controls.Find(name, True)(0), T)
        End Function

        Public ReadOnly Property Grid As DataGridView
            Get
                Return Ctl(Of DataGridView)("PageGrid")
            End Get
        End Property

        Public Function Menu(name As String) As ToolStripMenuItem
            Return CType(GetType(QuaveLin.Form1).GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Form), ToolStripMenuItem)
        End Function

        ''' <summary>Runs one of the window's Click handlers as the event would.</summary>
        Public Sub Run(handler As String)
            GetType(QuaveLin.Form1).GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Form, {Form, EventArgs.Empty})
            Application.DoEvents()
        End Sub

        ''' <summary>The menu's run (操作 > 执行), the sign-in answered "no". A run still going after two minutes is
        ''' ended by starting the printers and purging their queues, so a stuck run fails the test instead of hanging it.</summary>
        Public Sub Print()
            Answer = DialogResult.No
            Deadline = Now.AddMinutes(2)
            Menu("MenuOpRun").PerformClick()
            Application.DoEvents()
        End Sub

        ''' <summary>A step of During: clicks the menu item once the window offers it; the clock answers its message box
        ''' so (the steps have their own timer, as a timer does not tick again inside its own turn).</summary>
        Public Function Click(item As String, answer As DialogResult) As Boolean
            If Not (Menu(item).Available AndAlso Menu(item).Enabled) Then Return False
            Me.Answer = answer
            Menu(item).PerformClick()
            Return True
        End Function

        Private Sub Clock_Tick(sender As Object, e As EventArgs) Handles Clock.Tick
            For Each open As Form In Application.OpenForms.Cast(Of Form)().ToList()
                If open IsNot Form AndAlso open.Visible AndAlso open.GetType().Name = "MessageBoxForm" Then open.DialogResult = Answer
            Next
            If Now > Deadline Then
                Deadline = Date.MaxValue
                Cups("cupsenable", "PDF PDF2")
                Cups("cancel", "-a PDF PDF2")
            End If
        End Sub

        Private Sub Stepper_Tick(sender As Object, e As EventArgs) Handles Stepper.Tick
            If During.Count > 0 AndAlso During.Peek()() Then During.Dequeue()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Clock.Stop()
            Stepper.Stop()
            Form.Dispose()
        End Sub
    End Class

    Private Shared Function Cups(command As String, arguments As String) As String
        Dim start As New ProcessStartInfo(command, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        start.EnvironmentVariables("LC_ALL") = "C"
        Using p As Process = Process.Start(start)
            Dim text As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return text
        End Using
    End Function

    ''' <summary>A PDF whose pages are each filled with one colour.</summary>
    Private Shared Function MakePdf(file As String, ParamArray colours As XColor()) As String
        Using pdf As New PdfDocument()
            For Each c As XColor In colours
                Dim page As PdfPage = pdf.AddPage()
                page.Width = PdfSharp.Drawing.XUnit.FromPoint(300) : page.Height = PdfSharp.Drawing.XUnit.FromPoint(400)
                Using g As XGraphics = XGraphics.FromPdfPage(page)
                    g.DrawRectangle(New XSolidBrush(c), 20, 20, 260, 360)
                End Using
            Next
            pdf.Save(file)
        End Using
        Return file
    End Function

    ''' <summary>The files a cups-pdf printer has written so far.</summary>
    Private Shared Function Outputs(printer As String) As String()
        Dim dir As String = Home & "/" & printer
        Return If(Directory.Exists(dir), Directory.GetFiles(dir, "*.pdf"), New String() {})
    End Function

    ''' <summary>The files the printer has written since "before", in job order, once there are "count" of them (a minute at most).</summary>
    Private Shared Function NewOutputs(printer As String, before As String(), count As Integer) As String()
        Dim found As String() = {}
        For i As Integer = 1 To 600
            found = Outputs(printer).Except(before).OrderBy(Function(f) CInt(Regex.Match(f, "job_(\d+)").Groups(1).Value)).ToArray()
            If found.Length >= count Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Threading.Thread.Sleep(300)
        Return found
    End Function

    Private Shared Function Pages(file As String) As Integer
        Return PdfReader.Open(file, PdfDocumentOpenMode.Import).PageCount
    End Function

    ''' <summary>
    ''' Two files to one printer with custom copies: the 2-page file's row is given 2 copies with the set-copies
    ''' button, the first keeps 1. Each file is one job; the 2-page file comes out twice. A file listed between them
    ''' that does not open sends no job.
    ''' </summary>
    <Fact>
    Public Sub BatchPrintSendsEachFileAsAJobWithItsOwnCopies()
        Dim dir As String = NewFolder()
        Dim a As String = MakePdf(dir & "/a.pdf", XColors.Black, XColors.Black, XColors.Black)
        Dim b As String = MakePdf(dir & "/b.pdf", XColors.Black, XColors.Black)
        File.WriteAllText(dir & "/bad.pdf", "not a pdf")   ' a file that does not open: no job, not the one before again
        Dim before As String() = Outputs("PDF")
        Using w As New PrintWindow("PDF", a, dir & "/bad.pdf", b)
            w.Ctl(Of CheckBox)("ChCustomCopies").Checked = True
            w.Grid.CurrentCell = w.Grid.Rows(2).Cells(1)
            w.Ctl(Of NumericUpDown)("NPrintCopies").Value = 2
            w.Answer = DialogResult.Yes
            w.Run("CmdSetCopies_Click")
            w.Ctl(Of NumericUpDown)("NPrintCopies").Value = 1
            w.Print()
        End Using
        Assert.Equal({3, 4}, NewOutputs("PDF", before, 2).Select(AddressOf Pages))
    End Sub

    ''' <summary>
    ''' The black-and-white/colour split: of a file with a black, a red, a grey and a blue page, the black and grey
    ''' pages go to the main printer (PDF) and the red and blue ones to the colour printer (PDF2); a black page's file
    ''' goes to the main printer only.
    ''' </summary>
    <Fact>
    Public Sub ColourPagesGoToTheColourPrinterAndTheRestToTheMainOne()
        Dim dir As String = NewFolder()
        Dim c As String = MakePdf(dir & "/c.pdf", XColors.Black, XColors.Red, XColors.Gray, XColors.Blue)
        Dim k As String = MakePdf(dir & "/k.pdf", XColors.Black)
        Dim before As String() = Outputs("PDF"), beforeColour As String() = Outputs("PDF2")
        Using w As New PrintWindow("PDF", c, k)
            w.Ctl(Of CheckBox)("ChWhiteBlackPrint").Checked = True
            w.Ctl(Of ComboBox)("CmbColorPrinter").SelectedItem = "PDF2"
            w.Print()
        End Using
        Dim plain As String() = NewOutputs("PDF", before, 2), colour As String() = NewOutputs("PDF2", beforeColour, 1)
        Assert.Equal({2, 1}, plain.Select(AddressOf Pages))
        Assert.Equal({2}, colour.Select(AddressOf Pages))
        Dim colours As New Aspose.Pdf.Document(colour(0))
        Assert.All(Enumerable.Range(1, 2), Sub(i) Assert.Equal(Aspose.Pdf.ColorType.Rgb, colours.Pages(i).ColorType))
        Dim plains As New Aspose.Pdf.Document(plain(0))
        Assert.All(Enumerable.Range(1, 2), Sub(i) Assert.NotEqual(Aspose.Pdf.ColorType.Rgb, plains.Pages(i).ColorType))
    End Sub

    ''' <summary>
    ''' Range option 6 with a positive number prints that page alone: "3" on a 5-page file whose third page is red
    ''' gives one red page.
    ''' </summary>
    <Fact>
    Public Sub RangeOptionSixPrintsTheNamedPage()
        Dim dir As String = NewFolder()
        Dim f As String = MakePdf(dir & "/f.pdf", XColors.Black, XColors.Black, XColors.Red, XColors.Black, XColors.Black)
        Dim before As String() = Outputs("PDF")
        Using w As New PrintWindow("PDF", f)
            w.Ctl(Of ComboBox)("CmbPrintRange").SelectedIndex = 6
            w.Ctl(Of TextBox)("TPrintPageRange").Text = "3"
            w.Print()
        End Using
        Dim printed As String() = NewOutputs("PDF", before, 1)
        Assert.Equal({1}, printed.Select(AddressOf Pages))
        Assert.Equal(Aspose.Pdf.ColorType.Rgb, New Aspose.Pdf.Document(printed(0)).Pages(1).ColorType)
    End Sub

    ''' <summary>
    ''' Printer control on PDF2: "set as default" makes it CUPS' default. During a run of two files the menu's pause
    ''' stops the printer, so the first file's job waits in its queue, and the menu's resume starts the printer and
    ''' the job is printed; paused again, the second file's job waits and the menu's delete purges the queue and
    ''' ends the run.
    ''' </summary>
    <Fact>
    Public Sub SetDefaultPauseResumeAndPurgeActOnTheCupsPrinter()
        Dim dir As String = NewFolder()
        Dim d As String = MakePdf(dir & "/d.pdf", XColors.Black), e As String = MakePdf(dir & "/e.pdf", XColors.Black, XColors.Black)
        Dim before As String() = Outputs("PDF2")
        Dim seen As New List(Of String)
        Try
            Using w As New PrintWindow("PDF2", d, e)
                w.Answer = DialogResult.OK
                w.Run("CmdSetAsDefaultPriner_Click")
                Assert.Contains("system default destination: PDF2", Cups("lpstat", "-d"))
                ' A step that waits until lpstat shows what matches and the menu item can be clicked, and notes what lpstat showed.
                Dim after = Function(pattern As String, click As Func(Of Boolean)) As Func(Of Boolean)
                                Return Function()
                                           Dim shown As String = Cups("lpstat", "-p PDF2 -o PDF2")
                                           If Not Regex.IsMatch(shown, pattern) OrElse Not click() Then Return False
                                           seen.Add(shown)
                                           Return True
                                       End Function
                            End Function
                w.During.Enqueue(after("printer PDF2", Function() w.Click("MenuPause", DialogResult.Yes)))
                w.During.Enqueue(after("(?s)disabled.*\nPDF2-", Function() w.Click("MenuResume", DialogResult.Yes)))
                w.During.Enqueue(Function() Outputs("PDF2").Except(before).Any() AndAlso Cups("lpstat", "-o PDF2") = "" AndAlso w.Click("MenuPause", DialogResult.Yes))
                w.During.Enqueue(after("(?s)disabled.*\nPDF2-", Function() w.Click("MenuDel", DialogResult.Yes)))
                w.During.Enqueue(after("^printer PDF2 disabled[^\n]*\n\s*Paused\s*$", Function() True))
                w.Print()
            End Using
            Assert.Equal(4, seen.Count)
            Assert.Equal({1}, NewOutputs("PDF2", before, 1).Select(AddressOf Pages))
        Finally
            Cups("cupsenable", "PDF2")
            Cups("lpoptions", "-d PDF")
        End Try
    End Sub
End Class
