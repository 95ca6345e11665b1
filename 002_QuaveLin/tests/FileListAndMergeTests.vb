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
        MakePdf(dir & "/b.pdf", 300, 310, 320, 330, 340)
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
            w.Ctl(Of CheckBox)("ChSubFolder").Checked = True
            w.Run("MenuSubReadFiles_Click")
            Dim rows = Function() w.Grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(3).Value & "/" & r.Cells(1).Value & "." & r.Cells(2).Value).ToList()
            Assert.Equal({dir & "/a.pdf", dir & "/b.pdf", dir & "/sub/c.pdf"}, rows())
            w.AddFiles(more & "/d.pdf")
            Assert.Equal(4, w.Grid.Rows.Count)
            Assert.Equal("√", w.Grid.Rows(3).Cells(0).Value)
            ' A double-click on the check column's header clears every mark (the rows start checked), a click marks c.
            w.Run("DG_ColumnHeaderMouseDoubleClick", New DataGridViewCellMouseEventArgs(0, -1, 0, 0, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)))
            w.Run("DG_ColumnHeaderMouseDoubleClick", New DataGridViewCellMouseEventArgs(0, -1, 0, 0, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)))
            w.Run("DG_CellClick", New DataGridViewCellEventArgs(0, 2))
            Assert.Equal({"", "", "√", ""}, w.Grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CStr(r.Cells(0).Value)))
            w.Run("MenuOpsDelFiles_Click")   ' "No": delete the checked rows
            Assert.Equal({dir & "/a.pdf", dir & "/b.pdf", more & "/d.pdf"}, rows())

            ' Non-member: the names of the first half of the list (rows 0 and 1 of 3) get their page counts.
            w.Run("MenuOpAddPagesInfo_Click")
            Assert.True(File.Exists(dir & "/a(共3页).pdf") And File.Exists(dir & "/b(共5页).pdf") And File.Exists(more & "/d.pdf"))
            Assert.False(File.Exists(dir & "/a.pdf"))
            Assert.Contains("共有8页", w.Said.Last())
            Assert.Equal({"3", "5", Nothing}, w.Grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(4).Value?.ToString()))

            ' The counts saved to a text file chosen in the save dialog: again half the list.
            w.Typed.Enqueue(more & "/pages.txt")
            w.Answer = Function(text, buttons) If(buttons = MessageBoxButtons.YesNoCancel, DialogResult.Cancel, DialogResult.No)
            w.Run("MenuOpSavePages_Click")
            Assert.Equal({"页数" & vbTab & "文件名", "3" & vbTab & dir & "/a.pdf", "5" & vbTab & dir & "/b.pdf", "总页数" & vbTab & "8"},
                         File.ReadAllText(more & "/pages.txt").Split({vbCrLf}, StringSplitOptions.None))

            w.Answer = Function(text, buttons) DialogResult.OK
            w.Run("MenuSubFilesClear_Click")
            Assert.Equal(0, w.Grid.Rows.Count)
        End Using
    End Sub
End Class
