Imports System.IO
Imports System.Reflection
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

''' <summary>
''' Mode 8 as a non-member user runs it: the main window hides and shows the translation-pairing window, which is
''' filled in and run; every message box is answered (No to the sign-in, OK otherwise) and its text kept, then the
''' window is closed and the main window comes back.
''' </summary>
<Collection("QuaveLin window")>
Public Class Form2PairingTests
    Private Shared Function Find(Of T As Control)(f As Form, name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Function Field(o As Object, name As String) As Object
        Dim t As Type = o.GetType()
        While t IsNot Nothing
            Dim fi As FieldInfo = t.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic)
            If fi IsNot Nothing Then Return fi.GetValue(o)
            t = t.BaseType
        End While
        Return Nothing
    End Function

    ''' <summary>A PDF of 600 x 800 point pages; odd pages carry a label, each even page "Qty Total: N" at the left and a name further right.</summary>
    Private Shared Function MakeOrders(file As String, ParamArray orders As (Name As String, Qty As Integer)()) As String
        ' PDFsharp finds fonts through the Aspose.Pdf stand-in's fc-match resolver, which the stamps use too.
        If PdfSharp.Fonts.GlobalFontSettings.FontResolver Is Nothing Then PdfSharp.Fonts.GlobalFontSettings.FontResolver =
            CType(Activator.CreateInstance(GetType(Aspose.Pdf.Document).Assembly.GetType("Aspose.Pdf.Text.FcFontResolver"), True), PdfSharp.Fonts.IFontResolver)
        Using pdf As New PdfDocument()
            Dim font As New XFont("DejaVu Sans", 12)
            For i As Integer = 0 To orders.Length - 1
                For Each even As Boolean In {False, True}
                    Dim page As PdfPage = pdf.AddPage()
                    page.Width = PdfSharp.Drawing.XUnit.FromPoint(600) : page.Height = PdfSharp.Drawing.XUnit.FromPoint(800)
                    Using g As XGraphics = XGraphics.FromPdfPage(page)
                        If even Then
                            g.DrawString("Qty Total: " & orders(i).Qty, font, XBrushes.Black, 50, 300)
                            g.DrawString(orders(i).Name, font, XBrushes.Black, 300, 350)
                        Else
                            g.DrawString("Label " & (2 * i + 1), font, XBrushes.Black, 50, 400)
                        End If
                    End Using
                Next
            Next
            pdf.Save(file)
        End Using
        Return file
    End Function

    ''' <summary>Runs mode 8 from the main window; fill sets the pairing window's controls before its run button is clicked. Returns the message boxes' texts.</summary>
    Private Shared Function RunMode8(fill As Action(Of Form)) As List(Of String)
        Dim said As New List(Of String)
        Dim started As Boolean = False
        Using f As New QuaveLin.Form1(), answer As New Timer With {.Interval = 30}, drive As New Timer With {.Interval = 100}
            AddHandler answer.Tick, Sub()
                                        For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(o) o.Visible AndAlso o.GetType().Name = "MessageBoxForm").ToList()
                                            said.Add(CStr(Field(box, "msgbox_text")))
                                            box.DialogResult = If(CType(Field(box, "msgbox_buttons"), MessageBoxButtons) = MessageBoxButtons.YesNo, DialogResult.No, DialogResult.OK)
                                        Next
                                    End Sub
            AddHandler drive.Tick, Sub()
                                       Dim f2 As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(o) o.Visible AndAlso o.GetType().Name = "Form2")
                                       If f2 Is Nothing OrElse started Then Return
                                       started = True
                                       drive.Stop()
                                       Assert.False(f.Visible)
                                       fill(f2)
                                       Find(Of Button)(f2, "CmdDo").PerformClick()
                                       f2.Close()
                                   End Sub
            answer.Start() : drive.Start()
            f.Show()
            Application.DoEvents()
            Find(Of ComboBox)(f, "CmbFunction").SelectedIndex = 8
            Assert.True(started)
            Assert.True(f.Visible)
        End Using
        Return said
    End Function

    Private Shared Function NewFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "form2-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(Path.Combine(dir, "out"))
        Return dir
    End Function

    ''' <summary>
    ''' Pairs from a .txt (tab-separated, CRLF lines): each odd page gets its even page's name translated, times the
    ''' quantity, in the chosen font; even pages are deleted; a name with no pair is stamped as it is and put at the
    ''' top of the .txt.
    ''' </summary>
    <Fact>
    Public Sub PairsFromTxtStampTranslatedNamesOnOddPagesAndWriteBackMissingNames()
        Dim dir As String = NewFolder()
        Dim src As String = MakeOrders(Path.Combine(dir, "orders.pdf"), ("Blue Widget", 3), ("Red Gadget", 2))
        Dim pairs As String = Path.Combine(dir, "pairs.txt")
        File.WriteAllText(pairs, "blue widget" & vbTab & "蓝色小部件" & vbCrLf & "green lamp" & vbTab & "绿灯")
        Dim said As List(Of String) = RunMode8(Sub(f2)
                                                   Find(Of Label)(f2, "LSrcPdf").Text = src
                                                   Find(Of Label)(f2, "LSaveAsDir").Text = Path.Combine(dir, "out")
                                                   Find(Of Label)(f2, "LFromTxt").Text = pairs
                                                   Find(Of ComboBox)(f2, "CmbFontname").Text = "WenQuanYi Zen Hei"
                                               End Sub)
        Dim dest As String = Path.Combine(dir, "out", "orders.pdf")
        Assert.True(File.Exists(dest), String.Join(" | ", said))
        Assert.Matches("Pages:\s+2\n", Tool("pdfinfo", """" & dest & """"))
        ' At x = 100 per mille of 600 points (three quarters of it for a name with no pair), 65 per mille of 800 up from the foot.
        Assert.Matches(">1</word>\s+<word xMin=""60\.0+"" yMin=""[\d.]+"" xMax=""[\d.]+"" yMax=""748\.\d+"">蓝色小部件\*3<", Tool("pdftotext", "-f 1 -l 1 -bbox """ & dest & """ -"))
        Assert.Matches(">3</word>\s+<word xMin=""45\.0+"" yMin=""[\d.]+"" xMax=""[\d.]+"" yMax=""748\.\d+"">red</word>\s+<word [^>]+>gadget\*2<", Tool("pdftotext", "-f 2 -l 2 -bbox """ & dest & """ -"))
        Assert.Contains("WenQuanYi Zen Hei", Tool("pdffonts", """" & dest & """"))
        Assert.Equal("red gadget" & vbTab & "red gadget" & vbCrLf & "blue widget" & vbTab & "蓝色小部件" & vbCrLf & "green lamp" & vbTab & "绿灯", File.ReadAllText(pairs))
        Assert.Contains(said, Function(s) s.Contains("缺失1个商品"))
    End Sub

    ''' <summary>
    ''' Pairs typed in the text box: names with no pair go, before the list, to 我的查找替换对.txt in the output folder.
    ''' A non-member's run stops after page 4, so of six pages only 1 and 3 are stamped and only 2 and 4 deleted.
    ''' </summary>
    <Fact>
    Public Sub PairsFromTextBoxWriteMissingNamesToTheOutputFolderAndTheTrialStampsPages1And3Only()
        Dim dir As String = NewFolder()
        Dim src As String = MakeOrders(Path.Combine(dir, "orders.pdf"), ("Blue Widget", 3), ("Red Gadget", 2), ("Green Lamp", 5))
        Dim pairs As String = "blue widget、蓝色小部件" & vbCrLf & "green lamp、绿灯" & vbCrLf & "old lamp、旧灯" & vbCrLf & "tea cup、茶杯"
        RunMode8(Sub(f2)
                     Find(Of Label)(f2, "LSrcPdf").Text = src
                     Find(Of Label)(f2, "LSaveAsDir").Text = Path.Combine(dir, "out")
                     Find(Of RadioButton)(f2, "RFromTextBox").Checked = True
                     Find(Of TextBox)(f2, "TPairList").Text = pairs
                 End Sub)
        Dim dest As String = Path.Combine(dir, "out", "orders.pdf")
        Assert.Matches("Pages:\s+4\n", Tool("pdfinfo", """" & dest & """"))
        Assert.Matches("Label 3\s+red gadget\*2", Tool("pdftotext", "-f 2 -l 2 -layout """ & dest & """ -"))
        Assert.Equal("Label 5", Tool("pdftotext", "-f 3 -l 3 """ & dest & """ -").Trim())
        Assert.Matches("Qty Total: 5\s+Green Lamp", Tool("pdftotext", "-f 4 -l 4 -layout """ & dest & """ -"))
        Assert.Equal("red gadget、red gadget" & vbCrLf & pairs, File.ReadAllText(Path.Combine(dir, "out", "我的查找替换对.txt")))
    End Sub
End Class
