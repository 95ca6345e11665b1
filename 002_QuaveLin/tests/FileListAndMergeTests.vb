Imports System.IO

<Collection("QuaveLin window")>
Public Class FileListAndMergeTests
    ''' <summary>
    ''' The file list: the input folder from the folder dialog, reading it with sub-folders, adding a file, the
    ''' check column, deleting checked rows; then the page counts written into the file names and saved to a
    ''' text file, each stopping after half the list for a non-member.
    ''' </summary>
    <Fact>
    Public Sub FileListAndPageCounts()
        Dim dir As String = NewFolder(), more As String = NewFolder()
        MakePdf(dir & "/a.pdf", 300, 310, 320)
        MakePdf(more & "/b.pdf", 300, 310, 320, 330, 340)
        MakePdf(dir & "/sub/c.pdf", 300, 310)
        File.WriteAllText(dir & "/note.txt", "not a pdf")
        MakePdf(more & "/d.pdf", 300)
        Using w As New QuaveWindow(dir)
            w.Run("MenuSubInputDir_Click")
            Assert.Equal(dir, w.Ctl(Of TextBox)("TInputDir").Text)
            w.Typed.Enqueue(more)
            w.Run("MenuSubOutputDir_Click")
            Assert.Equal(more, w.Ctl(Of TextBox)("TOutputDir").Text)
            Assert.Equal(more, GetSetting("TordeLinTools", "Default", "PreFolder"))   ' where the next start's dialogs begin
            ' Leaving the boxes: a typed output folder stays, and the input folder's check leaves it as it is.
            w.Ctl(Of TextBox)("TOutputDir").Text = dir
            w.Run("TOutputDir_Validating", New ComponentModel.CancelEventArgs())
            w.Run("TInputDir_Validating", New ComponentModel.CancelEventArgs())
            Assert.Equal({dir, dir}, {w.Ctl(Of TextBox)("TOutputDir").Text, w.Ctl(Of TextBox)("TInputDir").Text})
            w.Ctl(Of CheckBox)("ChSubFolder").Checked = True
            w.Run("MenuSubReadFiles_Click")
            Dim rows = Function() w.Grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(3).Value & "/" & r.Cells(1).Value & "." & r.Cells(2).Value).ToList()
            Assert.Equal({dir & "/a.pdf", dir & "/sub/c.pdf"}, rows())
            w.AddFiles(more & "/b.pdf", more & "/d.pdf")
            Assert.Equal({dir & "/a.pdf", dir & "/sub/c.pdf", more & "/b.pdf", more & "/d.pdf"}, rows())
            Assert.Equal("√", w.Grid.Rows(3).Cells(0).Value)
            ' A double-click on the check column's header clears every mark (the rows start checked), a click marks c.
            w.Run("DG_ColumnHeaderMouseDoubleClick", New DataGridViewCellMouseEventArgs(0, -1, 0, 0, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)))
            w.Run("DG_ColumnHeaderMouseDoubleClick", New DataGridViewCellMouseEventArgs(0, -1, 0, 0, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)))
            w.Run("DG_CellClick", New DataGridViewCellEventArgs(0, 1))
            Assert.Equal({"", "√", "", ""}, w.Grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value)))
            w.Run("MenuOpsDelFiles_Click")   ' "No": delete the checked rows
            Assert.Equal({dir & "/a.pdf", more & "/b.pdf", more & "/d.pdf"}, rows())

            ' Non-member: the names of the first half of the list (rows 0 and 1 of 3) get their page counts.
            w.Run("MenuOpAddPagesInfo_Click")
            Assert.True(File.Exists(dir & "/a(共3页).pdf") And File.Exists(more & "/b(共5页).pdf") And File.Exists(more & "/d.pdf"))
            Assert.False(File.Exists(dir & "/a.pdf"))
            Assert.Contains("共有8页", w.Said.Last())
            Assert.Equal({"3", "5", Nothing}, w.Grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(4).Value?.ToString()))

            ' The counts saved to a text file chosen in the save dialog: again half the list.
            w.Typed.Enqueue(more & "/pages.txt")
            w.Answer = Function(text, buttons) If(buttons = MessageBoxButtons.YesNoCancel, DialogResult.Cancel, DialogResult.No)
            w.Run("MenuOpSavePages_Click")
            Assert.Equal({"页数" & vbTab & "文件名", "3" & vbTab & dir & "/a.pdf", "5" & vbTab & more & "/b.pdf", "总页数" & vbTab & "8"},
                         File.ReadAllText(more & "/pages.txt").Split({vbCrLf}, StringSplitOptions.None))

            ' "Yes": only the highlighted row goes, though another row is checked.
            w.Grid.Rows(2).Cells(0).Value = "√"
            w.Grid.ClearSelection() : w.Grid.Rows(0).Selected = True
            Dim kept As List(Of Object) = w.Grid.Rows.Cast(Of DataGridViewRow)().Skip(1).Select(Function(r) r.Cells(1).Value).ToList()
            w.Answer = Function(text, buttons) If(buttons = MessageBoxButtons.YesNoCancel, DialogResult.Yes, DialogResult.OK)
            w.Run("MenuOpsDelFiles_Click")
            Assert.Equal(kept, w.Grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(1).Value))

            w.Answer = Function(text, buttons) DialogResult.OK
            w.Run("MenuSubFilesClear_Click")
            Assert.Equal(0, w.Grid.Rows.Count)

            ' A file that does not open, first in the list, is neither renamed nor counted, in the names or in the saved list.
            File.WriteAllText(more & "/bad.pdf", "not a pdf")
            w.AddFiles(more & "/bad.pdf", more & "/d.pdf")
            w.Run("MenuOpAddPagesInfo_Click")
            Assert.True(File.Exists(more & "/bad.pdf") And File.Exists(more & "/d(共1页).pdf"))
            Assert.Contains("共有1页", w.Said.Last())
            w.Typed.Enqueue(more & "/opened.txt")
            w.Answer = Function(text, buttons) If(buttons = MessageBoxButtons.YesNoCancel, DialogResult.Cancel, DialogResult.No)
            w.Run("MenuOpSavePages_Click")
            Assert.Equal({"页数" & vbTab & "文件名", "1" & vbTab & more & "/d.pdf", "总页数" & vbTab & "1"},
                         File.ReadAllText(more & "/opened.txt").Split({vbCrLf}, StringSplitOptions.None))
        End Using
    End Sub

    Private Shared Sub Merge(w As QuaveWindow, mode As Integer, output As String)
        w.Ctl(Of ComboBox)("CmbFunction").SelectedIndex = 1
        w.Ctl(Of ComboBox)("CmbPdfMergeMode").SelectedIndex = mode
        w.Ctl(Of TextBox)("TOutputDir").Text = output
    End Sub

    ''' <summary>
    ''' Merge mode 1: the listed PDFs in list order into one file; a non-member's run stops at row Count\2+1.
    ''' </summary>
    <Fact>
    Public Sub MergeListedPdfs()
        Dim dir As String = NewFolder(), out As String = NewFolder()
        Dim files As String() = Enumerable.Range(0, 6).Select(Function(i) MakePdf(dir & "/f" & i & ".pdf", 300 + 10 * i)).ToArray()
        MakePdf(dir & "/f2.pdf", 320, 325)
        Using w As New QuaveWindow()
            Merge(w, 1, out)
            w.AddFiles(files)
            w.Ctl(Of TextBox)("TMergePdfName").Text = "all"
            w.Run("CmdPdfMerge_Click")
            Assert.Equal({300.0, 310, 320, 325, 330, 340}, Widths(out & "/all.pdf"))
            ' Every 2 files into one: all-1, all-2, and the rest (row 4, where the run stops) in all-3.
            w.Ctl(Of CheckBox)("ChMergeNAsOne").Checked = True
            w.Answer = Function(text, buttons) If(text.Contains("覆盖"), DialogResult.Yes, DialogResult.No)   ' all.pdf is there
            w.Run("CmdPdfMerge_Click")
            Assert.Equal({300.0, 310}, Widths(out & "/all-1.pdf"))
            Assert.Equal({320.0, 325, 330}, Widths(out & "/all-2.pdf"))
            Assert.Equal({340.0}, Widths(out & "/all-3.pdf"))
            Assert.False(File.Exists(out & "/all-4.pdf"))
            ' A PDF that does not open is left out, not replaced by the one before it.
            File.WriteAllText(dir & "/bad.pdf", "not a pdf")
            w.Answer = Function(text, buttons) DialogResult.OK
            w.Run("MenuSubFilesClear_Click")
            w.AddFiles(files(0), files(1), dir & "/bad.pdf")
            w.Ctl(Of CheckBox)("ChMergeNAsOne").Checked = False
            w.Ctl(Of TextBox)("TMergePdfName").Text = "some"
            w.Answer = Function(text, buttons) DialogResult.No
            w.Run("CmdPdfMerge_Click")
            Assert.Equal({300.0, 310}, Widths(out & "/some.pdf"))
        End Using
    End Sub

    ''' <summary>Merge mode 1 from pictures: each picture becomes a page of its own size through Convert.exe.</summary>
    <Fact>
    Public Sub MergeListedPictures()
        Dim dir As String = NewFolder(), out As String = NewFolder()
        Tool("convert", "-size 200x100 xc:red " & dir & "/p1.jpg")
        Tool("convert", "-size 150x250 xc:blue " & dir & "/p2.png")
        Tool("convert", "-size 120x80 xc:green " & dir & "/p3.GIF")
        File.WriteAllText(dir & "/readme", "no extension")
        Using w As New QuaveWindow()
            Merge(w, 1, out)
            w.Ctl(Of CheckBox)("ChPdfMergeFromPics").Checked = True
            ' Reading the folder lists each picture, whatever the case of its extension, and no file without one.
            w.Ctl(Of TextBox)("TInputDir").Text = dir
            w.Run("MenuSubReadFiles_Click")
            Assert.Equal({"p1.jpg", "p2.png", "p3.GIF"}, w.Grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(1).Value & "." & r.Cells(2).Value).OrderBy(Function(n) n, StringComparer.Ordinal))
            w.Grid.Rows.Clear()
            w.AddFiles(dir & "/p1.jpg", dir & "/p2.png", dir & "/p3.GIF")
            w.Ctl(Of TextBox)("TMergePdfName").Text = "pics"
            w.Run("CmdPdfMerge_Click")
            Assert.Equal({(200.0, 100.0), (150.0, 250.0), (120.0, 80.0)}, Pages(out & "/pics.pdf").Select(Function(p) (p.W, p.H)))
        End Using
    End Sub

    ''' <summary>
    ''' Merge mode 2: each sub-folder of a main folder from list A into SubFolder.pdf beside it (rule 1), after
    ''' the disk check reads the folder's size through CreateObject("Scripting.FileSystemObject"). A non-member
    ''' gets half the files of a folder and half the sub-folders.
    ''' </summary>
    <Fact>
    Public Sub MergeSubFolders()
        Dim main As String = NewFolder()
        MakePdf(main & "/s1/x1.pdf", 300) : MakePdf(main & "/s1/x2.pdf", 310, 315) : MakePdf(main & "/s1/x3.pdf", 320)
        MakePdf(main & "/s2/y1.pdf", 400) : MakePdf(main & "/s2/y2.pdf", 410)
        MakePdf(main & "/s3/z1.pdf", 500) : MakePdf(main & "/s3/z2.pdf", 510)
        Using w As New QuaveWindow()
            Merge(w, 2, NewFolder())
            w.Typed.Enqueue(main)
            w.Run("CmdAPdf_Click")
            ' A cancelled folder dialog adds nothing.
            w.Typed.Enqueue(Nothing)
            w.Run("CmdAPdf_Click")
            Assert.Equal(1, w.Ctl(Of ComboBox)("CmbAPdfList").Items.Count)
            w.Run("CmdPdfMerge_Click")
            Assert.Equal({300.0, 310, 315}, Widths(main & "/s1.pdf"))
            Assert.Equal({400.0, 410}, Widths(main & "/s2.pdf"))
            Assert.False(File.Exists(main & "/s3.pdf"))
            Assert.Contains("共合并生成2个Pdf文件", w.Said.Last())
        End Using
    End Sub

    ''' <summary>
    ''' Merge mode 2 from pictures, each picture to its own PDF as well: a PDF named after each picture beside it,
    ''' and the merged PDF of each sub-folder.
    ''' </summary>
    <Fact>
    Public Sub MergeSubFoldersOfPicturesEachToItsOwnPdf()
        Dim main As String = NewFolder()
        For Each p As String In {"s1/a", "s1/b", "s2/c", "s2/d"}
            Directory.CreateDirectory(Path.GetDirectoryName(main & "/" & p))
            Tool("convert", "-size 200x100 xc:red " & main & "/" & p & ".jpg")
        Next
        Using w As New QuaveWindow()
            Merge(w, 2, NewFolder())
            w.Ctl(Of CheckBox)("ChPdfMergeFromPics").Checked = True
            w.Ctl(Of CheckBox)("ChEachPicToPdf").Checked = True
            w.Ctl(Of CheckBox)("ChToPdfAndMerge").Checked = True
            w.Typed.Enqueue(main)
            w.Run("CmdAPdf_Click")
            w.Run("CmdPdfMerge_Click")
            Assert.Equal({"s1.pdf", "s1/a.pdf", "s1/b.pdf", "s2.pdf", "s2/c.pdf", "s2/d.pdf"}, Directory.GetFiles(main, "*.pdf", SearchOption.AllDirectories).Select(Function(f) f.Substring(main.Length + 1)).OrderBy(Function(f) f))
            Assert.Equal({(200.0, 100.0), (200.0, 100.0)}, Pages(main & "/s2.pdf").Select(Function(p) (p.W, p.H)))
            Assert.Equal({(200.0, 100.0)}, Pages(main & "/s2/d.pdf").Select(Function(p) (p.W, p.H)))
        End Using
    End Sub

    ''' <summary>
    ''' Merge mode 3: the n-th files of lists A, B, C and D into A_B_C_D.pdf, six pairs for a non-member; a
    ''' right-click on list D clears D alone.
    ''' </summary>
    <Fact>
    Public Sub MergePairsFromLists()
        Dim dir As String = NewFolder(), out As String = NewFolder()
        Dim lists As New Dictionary(Of String, String())
        For Each l As String In {"A", "B", "C", "D"}
            Dim n As Integer = lists.Count
            lists(l) = Enumerable.Range(0, 7).Select(Function(i) MakePdf(dir & "/" & l & i & ".pdf", 300 + 100 * n + i)).ToArray()
        Next
        Using w As New QuaveWindow()
            Merge(w, 3, out)
            w.Ctl(Of CheckBox)("ChCPdfList").Checked = True
            w.Ctl(Of CheckBox)("ChDPdfList").Checked = True
            For Each l As String In {"A", "B", "C", "D"}
                w.Typed.Enqueue(String.Join(" ", lists(l).Select(Function(f) """" & f & """")))
                w.Run("Cmd" & l & "Pdf_Click")
            Next
            Assert.True({"A", "B", "C", "D"}.All(Function(l) w.Ctl(Of Button)("Cmd" & l & "Pdf").Enabled))
            ' A cancelled file dialog adds nothing and says nothing.
            Dim said As Integer = w.Said.Count
            For Each l As String In {"A", "B", "C"}
                w.Typed.Enqueue(Nothing)
                w.Run("Cmd" & l & "Pdf_Click")
                Assert.Equal(7, w.Ctl(Of ComboBox)("Cmb" & l & "PdfList").Items.Count)
            Next
            Assert.Equal(said, w.Said.Count)
            w.Run("CmdPdfMerge_Click")
            For i As Integer = 0 To 5
                Assert.Equal({300.0 + i, 400 + i, 500 + i, 600 + i}, Widths(out & "/A" & i & "_B" & i & "_C" & i & "_D" & i & ".pdf"))
            Next
            Assert.Equal(6, Directory.GetFiles(out).Length)
            w.Answer = Function(text, buttons) DialogResult.OK
            w.Run("CmbCPdfList_MouseUp", New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0), w.Ctl(Of ComboBox)("CmbDPdfList"))
            Assert.Equal("清空D列表？", w.Said.Last())
            Assert.Equal(0, w.Ctl(Of ComboBox)("CmbDPdfList").Items.Count)
            Assert.Equal(7, w.Ctl(Of ComboBox)("CmbCPdfList").Items.Count)
        End Using
    End Sub
End Class
