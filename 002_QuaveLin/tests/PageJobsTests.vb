Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

''' <summary>
''' QuaveLin's main window built in-process as the non-member start makes it, with a clock that answers the
''' modal boxes it opens the way a user would: message boxes (each text kept in Said), file dialogs (the next
''' name in Typed is typed in and Open/Save clicked) and the folder dialog (the next name in Typed, if any, is
''' chosen, and OK clicked).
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
    Public Sub Run(handler As String, Optional e As EventArgs = Nothing)
        Dim m As MethodInfo = GetType(QuaveLin.Form1).GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
        m.Invoke(Form, New Object() {Form, If(e, EventArgs.Empty)})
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
                    If TypeOf dialog Is FileDialog Then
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

    ''' <summary>Writes a PDF whose page i is widths(i) x 400 points with a black band, so each page is known by its width.</summary>
    Public Function MakePdf(file As String, ParamArray widths As Integer()) As String
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        Using pdf As New PdfDocument()
            For Each w As Integer In widths
                Dim page As PdfPage = pdf.AddPage()
                page.Width = PdfSharp.Drawing.XUnit.FromPoint(w) : page.Height = PdfSharp.Drawing.XUnit.FromPoint(400)
                Using g As XGraphics = XGraphics.FromPdfPage(page)
                    g.DrawRectangle(XBrushes.Black, 0, 150, w, 100)
                End Using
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
