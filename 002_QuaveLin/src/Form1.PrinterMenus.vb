' Printer-related handlers for the main form: setting the default printer, opening a printer's
' Shell verbs, pausing, stopping and resuming a print run, and the copy-count and back-page
' options. The Shell-verb helper drives the Windows printers folder by matching localized
' (Chinese) verb names, so it acts only where those names appear. The stop and resume menus share
' the OpPause/OpResume flags and the printer handle held in GetPrintingInfos.
Imports System.Printing
Imports System.Text.Encoding
Imports System.Windows.Forms.ListView
Imports Aspose.Imaging
Imports Aspose.Imaging.FileFormats.Dng
Imports Aspose.Imaging.FileFormats.Epub
Imports Aspose.Imaging.FileFormats.Tiff
Imports Aspose.Pdf
Imports Aspose.Pdf.LogicalStructure
Imports Aspose.Words
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.IO.Compression
Imports System.Environment
Imports Aspose.Pdf.Annotations
Imports System.Drawing

Imports ThoughtWorks.QRCode.Codec
Imports ThoughtWorks.QRCode.Codec.Data

Imports System.Management
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D



Partial Public Class Form1
    Inherits System.Windows.Forms.Form


#Region "打印机设置"
    ''' <summary>
    ''' Only the first true flag acts, in the order delete, rename, properties, preferences, pause,
    ''' cancel, resume. With no flag set, it looks for the "set as default printer" verb.
    ''' </summary>
    Private Function SetPrinterDefaultOrShowProperty(
                     ByVal PrinterName As String,
                     Optional ByVal ShowProperty As Boolean = False,
                     Optional ByVal ShowPreference As Boolean = False,
                     Optional ByVal PauseMe As Boolean = False,
                     Optional ByVal CancelMe As Boolean = False,
                     Optional ByVal ResumeContinueMe As Boolean = False,
                     Optional ByVal RenameMe As Boolean = False,
                     Optional ByVal NewName As String = "我的专用打印机",
                     Optional ByVal DeleteMe As Boolean = False) As Boolean

        ' Late-bound Shell.Application COM object, so the items and verbs below are resolved at
        ' run time.
        Dim objShell = CreateObject("Shell.Application")
        Dim item, verb
        Dim verbName As String


        ' Namespace 4 is the Shell printers folder. Its items are matched by display name, which
        ' must equal PrinterName exactly.
        For Each item In objShell.NameSpace(4).Items
            verbName = item.name
            If item.name = PrinterName Then
                verb = item.Verbs
                For Each verb In item.Verbs
                    verbName = verb.name

                    If DeleteMe Then
                        If InStr(verbName, "删除") Then
                            verb.doit()
                            ' GoTo leaves both loops at once as soon as the matching verb has run.
                            GoTo found
                        End If
                    ElseIf RenameMe Then
                        If InStr(verbName, "重命名") Then
                            verb.name = NewName
                            verb.doit() '执行重命名
                            GoTo found
                        End If
                    ElseIf ShowProperty Then
                        ' "属性" alone also matches "打印机属性", so the first verb containing "属性" is
                        ' the one run.
                        If (InStr(verbName, "打印机属性") Or InStr(verbName, "属性")) Then
                            verb.doit() '显示属性
                            GoTo found
                        End If
                    ElseIf ShowPreference Then
                        If InStr(verbName, "打印首选项") Then
                            verb.doit() '显示首选项
                            GoTo found
                        End If
                    ElseIf PauseMe Then
                        If InStr(verbName, "暂停打印") Then
                            verb.doit()
                            GoTo found
                        End If
                    ElseIf CancelMe Then
                        If InStr(verbName, "取消打印") Then
                            verb.doit()
                            GoTo found
                        End If
                    ElseIf ResumeContinueMe Then
                        If (InStr(verbName, "恢复打印") Or InStr(verbName, "继续打印")) Then
                            verb.doit()
                            GoTo found
                        End If
                    Else  '设置默认打印机
                        If InStr(verbName, "设置为默认打印机") Then verb.doit() : GoTo found
                    End If
                Next verb
                ' Only the first printer with a matching name is searched, whether or not a verb
                ' was found on it.
                Exit For
            End If
        Next item
found:
    End Function

    Private Sub CmbBPdfList_MouseUp(sender As Object, e As MouseEventArgs) Handles CmbBPdfList.MouseUp
        ' A right-click on the PDF list reuses the PDF button's right-click handler.
        If e.Button = Windows.Forms.MouseButtons.Right Then CmdBPdf_MouseUp(sender, e)
    End Sub

    Private Sub CmdSetAsDefaultPriner_Click(sender As Object, e As EventArgs) Handles CmdSetAsDefaultPriner.Click
        '设置打印机
        Dim job As Integer
        ' Runs only when more than one printer is listed; otherwise it just beeps.
        If CmbPrinters.Items.Count > 1 Then
            ' Failures here, such as missing administrator rights, are ignored, and execution
            ' falls through to the check below.
            On Error Resume Next '更改失败，是因为没有管理员权限
            ' The wmic step is skipped when the name holds quotes or characters special to
            ' cmd.exe, since the name is pasted into a quoted command line.
            If CmbPrinters.Text.IndexOfAny("'""&|<>^%".ToCharArray()) < 0 Then
                job = Shell("cmd.exe /c wmic printer where name='" & CmbPrinters.Text & "' set default='TRUE'", AppWinStyle.Hide)
            End If
            ' The message reflects only SetDefaultPrinter's result, not the hidden wmic command.
            If SetDefaultPrinter(CmbPrinters.Text) Then
                MsgBox("已成功将【" & CmbPrinters.Text & "】设置为默认打印机！", Microsoft.VisualBasic.MsgBoxStyle.Information, "消息")
            Else
                MsgBox("默认打印机设置失败！", Microsoft.VisualBasic.MsgBoxStyle.Critical, "消息")
            End If
        Else
            Beep()
        End If
    End Sub

    Private Sub CmdSetPrinterProperties_Click(sender As Object, e As EventArgs) Handles CmdSetPrinterProperties.Click
        SetPrinterDefaultOrShowProperty(CmbPrinters.Text, True)     '显示属性
    End Sub
#End Region

#Region "中止操作"
    Private Sub MenuStop_Click(sender As Object, e As EventArgs) Handles MenuStop.Click
        ResultCode = MsgBox("终止操作？", MsgBoxStyle.Exclamation Or
                                  MsgBoxStyle.YesNo Or
                                  MsgBoxStyle.DefaultButton2, "消息")
        ' The default button is No.
        If ResultCode = vbYes Then
            OpPause = False
            OpResume = False
            ' Sets the abort flag on GetPrintingInfos and hides all three job menus; nothing is
            ' undone here.
            GetPrintingInfos.Abort = True   '中止
            MenuResume.Visible = False
            MenuPause.Visible = False
            MenuStop.Visible = False
        End If
    End Sub

    Private Sub MenuResume_Click(sender As Object, e As EventArgs) Handles MenuResume.Click
        ResultCode = MsgBox("恢复操作？", MsgBoxStyle.Exclamation Or
                                  MsgBoxStyle.YesNo Or
                                  MsgBoxStyle.DefaultButton2, "消息")

        If ResultCode = vbYes Then
            Dim Joba As Integer
            On Error Resume Next
            ' Starts the spooler service hidden, without waiting, before the resume command is
            ' sent.
            Joba = Shell("cmd.exe /c net start spooler", AppWinStyle.Hide, False)
            Dim ThisPrinterInfos As Byte
            ' Level 0 with PRINTER_CONTROL_RESUME sends only a command to the stored printer
            ' handle. The Byte is a placeholder buffer.
            Dim Rec As Integer = SetPrinter(GetPrintingInfos.ThisPrinterHanlde, 0, ThisPrinterInfos, GetPrintingInfos.PRINTER_CONTROL_RESUME)
            ' A nonzero result means success. Only then does the state flip to resumed, showing
            ' Pause again.
            If Rec Then '0表示失败
                OpPause = False
                OpResume = True
                MenuResume.Visible = False
                MenuPause.Visible = True
            End If
        End If
    End Sub
#End Region

#Region "打印设置"
    Private Sub NPrintCopies_ValueChanged(sender As Object, e As EventArgs) Handles NPrintCopies.ValueChanged
        ChIncrementPrint.Checked = False
        ' Both options are cleared on every change and enabled only from 10 copies up; for
        ' example, 9 copies disables them and 10 enables them.
        ChIncrementPrint.Enabled = (NPrintCopies.Value >= 10)
        ChReplacePrint.Checked = False
        ChReplacePrint.Enabled = (NPrintCopies.Value >= 10)
    End Sub

    Private Sub CmbPrintInsertPage_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbPrintInsertPage.SelectedIndexChanged
        '如果是连续打印，则隐藏
        NPrintInsert.Value = 0
        ' The index is compared as text, so indexes 2, 3, 6 and 7 show the insert count. For
        ' example, index 3 shows it, while index 4 hides it.
        NPrintInsert.Visible = "2367".Contains(CmbPrintInsertPage.SelectedIndex)
        ' Indexes above 3 need a back-page file, so the file picker opens at once.
        If CmbPrintInsertPage.SelectedIndex > 3 Then LBackPage_Click(sender, e)
    End Sub

    Private Sub LBackPage_Click(sender As Object, e As EventArgs) Handles LBackPage.Click
        '选择背页文件
        FileOpen.Title = "添加待嵌入作为背面页面的Pdf、Word文件"
        FileOpen.Filter = "Pdf和Word|*.doc;*.docx;*.pdf"
        FileOpen.Multiselect = False
        ' On cancel, the previous back-page path stays in place.
        If FileOpen.ShowDialog = DialogResult.Cancel Then Exit Sub
        LBackPage.Text = FileOpen.FileName
        ' Dir returns an empty string for a missing file, which turns back-page binding off.
        If Dir(LBackPage.Text) = "" Then ChBindBackPage.Checked = False
    End Sub
#End Region
End Class
