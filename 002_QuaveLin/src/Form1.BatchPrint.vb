' Runs a batch print over every row of PageGrid or, with ChWordToPdf checked, only converts each
' row's file to a PDF in the output folder. It first checks the options and the status of the
' chosen printers. It then walks the rows and turns Word files into TmpPrint.pdf under AppPath.
' For each serial number or replacement line it reopens the PDF, writes the value over the token,
' keeps the pages the range mode selects, can reverse them, moves colour pages into a second
' document and interleaves a bound back page. Each finished document is saved to PrintPdf.pdf
' under AppPath just before StartPrint is called with its page count, row, copies and price, and
' the run shares GetPrintingInfos (queue details and the Abort flag), IsValidated and each row's
' status cell 8 with the rest of the form.
Imports System.IO
Imports System.Threading
Imports Aspose.Pdf
Imports Aspose.Pdf.Text
Imports System.Drawing.Printing
Imports System.Printing
Imports System.Management
Imports Aspose.Pdf.Facades
Imports Aspose.Pdf.Vector
Imports Aspose.Words.Fonts
Imports Aspose.Words
Imports Aspose.Words.Saving
Imports Aspose.Words.Replacing
Imports System.Text.RegularExpressions
Imports System.Drawing.Imaging
Imports Aspose
Imports ThoughtWorks.QRCode.Codec
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Everything runs on the UI thread; the Application.DoEvents calls inside the long loops keep
    ''' the form painting and let other handlers run, so GetPrintingInfos.Abort can change between
    ''' pages and passes. Every early Exit Sub comes before SetControlsState(True), so a refused run
    ''' leaves the controls as they were.
    ''' </summary>
    Private Sub CmdBatPrints_Click(sender As Object, e As EventArgs) Handles CmdBatPrints.Click
        Dim AsTitleDoc As Aspose.Pdf.Document 'asp ose.pdf文件对象
        Dim AsFileDoc As Aspose.Pdf.Document ' the document AsTitleDoc is opened as, released once its pass is sent
        Dim AsOutDoc As Aspose.Pdf.Document 'asp ose.pdf文件对象；用于插入打印时的过页符打印之用
        Dim AsInsertDoc As Aspose.Pdf.Document 'asp ose.pdf文件对象；用于插入打印时的过页符打印之用
        Dim AsDualDoc As Aspose.Pdf.Document 'asp ose.pdf文件对象；用于双面打印时的分拣打印之用
        Dim AsInvertDoc As Aspose.Pdf.Document 'asp ose.pdf文件对象；用于页面筛选、反顺序及黑白彩色分拣时的临时之用
        Dim AsCombineDoc As Aspose.Pdf.Document ' asp ose.pdf文件对象；用于双面打印时的正反面对应组合打印之用
        ' In range mode 11 this holds the pages before the duplex span, sent as the first of three
        ' jobs.
        Dim AsBackDoc As Aspose.Pdf.Document
        ' Page interleaved after every printed page when ChBindBackPage is on. It is taken once
        ' from the LBackPage file for insert modes 4 to 7, or on each pass from the opened
        ' document for modes 0 to 3.
        Dim AsBackPage As Aspose.Pdf.Page
        ' Running total of pages times copies sent in this run, over every row and pass; it feeds
        ' the LSendPages and LPrintStatus labels.
        Dim PrtTaskCount As Long = 0
        ' Counts sent passes; it drives the progress bar after each pass and, in a run that is not
        ' validated, ends a row's passes once it reaches 5.
        Dim PrtIndexCount As Long
        ' Filled by GetPrinterStatusCodeInt with the number of jobs queued on the printer; sending
        ' waits while it is 15 or more.
        Dim PrintTaskCount As Long
        Dim TotalPrintCheckPage As Long
        Dim TotalPrintWhitePage As Long
        Dim TReplaceDocPrintList() As String
        Dim HavePrivateSealed As Boolean
        Dim psWhitePrint As PrinterSettings
        ' Copies for the current pass, worked out again before each send from the row's cell 6 or
        ' from NPrintCopies.
        Dim ThisCopies As Integer = 0
        TotalPrinted = 0
        If PageGrid.Rows.Count = 0 Then
            MsgBox("请先添加待打印的文档入列表！", vbCritical, "消息")
            Exit Sub
        End If
        ' Dir with vbDirectory returns an empty string when the folder does not exist. Conversion
        ' needs an existing output folder, so the output box's double-click handler is invoked for
        ' the user to set one, and the run stops.
        If ChWordToPdf.Checked And Dir(TOutputDir.Text, vbDirectory) = "" Then
            MsgBox("请先指定转换后的输出保存目录！", vbCritical, "消息")
            TOutputDir_DoubleClick(sender, e)
            Exit Sub
        End If
        ' Item 0 of the printer list is not counted as a printer, so a count of 1 means there is
        ' no real one; conversion mode prints nothing and skips the check.
        If CmbPrinters.Items.Count = 1 And ChWordToPdf.Checked = False Then
            MsgBox("本机未安装得有实体打印机，批量打印功能禁用！", vbCritical, "消息")
            Exit Sub
        End If
        ' Sending black-and-white and colour pages separately needs a real entry in
        ' CmbColorPrinter; the option is unticked before returning.
        If CmbColorPrinter.Items.Count = 1 And ChWhiteBlackPrint.Checked And ChWordToPdf.Checked = False Then
            ResultCode = MsgBox("本机至少安装得1台实体彩色打印机，方能使用黑白彩色页面分别打印模式！", vbCritical, "消息")
            ChWhiteBlackPrint.Checked = False
            Exit Sub
        End If
        Dim NN As Integer, MM As Integer, DD As Integer
        ' Row loop bounds: forward from row 0 to the last row in steps of 1, replaced further down
        ' when ChReversePrint is checked.
        NN = 0 : MM = PageGrid.Rows.Count - 1 : DD = 1
        ' True when colour splitting is on and both lists name the same printer. The user must
        ' confirm that this printer chooses colour by itself; Cancel turns colour splitting off
        ' for this run, but the run goes on.
        Dim SamePrinterTow As Boolean = ChWhiteBlackPrint.Checked And CmbPrinters.Text = CmbColorPrinter.Text
        If SamePrinterTow And ChWordToPdf.Checked = False Then
            ResultCode = MsgBox("本次打印启用了使用同一部打印机分别打印黑白页面和彩色页面，请确保本打印机属性设置中支持颜色自动智能选择的模式，否则只能指定使用独立的彩色打印机进行彩色页面的打印！" & vbCrLf & "继续使用同一部打印机进行黑白彩色分别打印(错误选择将自行承担计费错误和未能黑白彩色分别打印的责任！)？", vbQuestion + vbCritical + vbOKCancel + vbDefaultButton2, "消息")
            If ResultCode = vbCancel Then
                SamePrinterTow = False
                ChWhiteBlackPrint.Checked = False
            End If
        End If

        ' A copy count of 100 or more needs confirmation; Cancel returns focus to the copies box.
        If NPrintCopies.Value >= 100 And ChWordToPdf.Checked = False Then
            ResultCode = MsgBox("确实需要打印这么多的份数吗？", vbQuestion + vbCritical + vbOKCancel, "消息")
            If ResultCode = vbCancel Then
                NPrintCopies.Focus()
                Exit Sub
            End If
        End If
        Dim TTokenToolsWords() As String

        ' Per-row copies live in cell 6. The first row found with 0 asks once: Yes stops the run
        ' so counts can be entered, No sets DoubleClickLiY so later zero rows are set to 1 without
        ' asking. The row that raised the prompt keeps 0, but the copy rule used when sending
        ' reads 0 as 1, so it still prints one copy.
        If ChCustomCopies.Checked And ChWordToPdf.Checked = False Then
            Dim vCopies As Integer
            Dim DoubleClickLiY As Boolean = False
            For IK = 0 To PageGrid.Rows.Count - 1
                vCopies = PageGrid.Rows(IK).Cells(6).Value
                If vCopies = 0 Then
                    If DoubleClickLiY = False Then
                        ResultCode = MsgBox("本次打印开启了自定义打印份数的模式，但某些待打印的文件尚未指定自定义打印份数！" & vbCrLf & _
                                                                       "是——重新指定自定义打印份数" & vbCrLf & "否——直接默认为1份数", vbYesNo + vbCritical + vbQuestion, "消息")
                        If ResultCode = vbYes Then
                            Exit Sub
                        Else
                            DoubleClickLiY = True
                        End If
                    Else
                        PageGrid.Rows(IK).Cells(6).Value = 1
                    End If

                End If
            Next
        End If
        ' The token box's Tag holds its untouched text, so equal text means no token was entered;
        ' increment and replace printing both need a token to find on the page.
        If (ChIncrementPrint.Checked Or ChReplacePrint.Checked) And TPrintToken.Text.Trim() = TPrintToken.Tag And ChWordToPdf.Checked = False Then
            MsgBox("请先指定递增/替换打印变量在文档中的标记符！", vbCritical, "消息")
            TPrintToken.SelectAll()
            TPrintToken.Focus()
            Exit Sub
        End If
        ' Price checks: a black-and-white price over 500 or a colour price over 100000 must be
        ' confirmed, and No puts back 50 or 200 and stops the run.
        If ChRecordSum.Checked And ChWordToPdf.Checked = False Then
            If NPrintPrice.Value > 500 Then
                ResultCode = MsgBox("每页黑白打印的单价设置是否合理正确？", vbQuestion + vbCritical + vbYesNo + vbDefaultButton2, "消息")
                If ResultCode = vbNo Then
                    NPrintPrice.Focus()
                    NPrintPrice.Value = 50
                    Exit Sub
                End If
            End If
            If NPrintPriceColor.Value > 100000 And ChWordToPdf.Checked = False Then
                ResultCode = MsgBox("每页彩色打印的单价设置是否合理正确？", vbQuestion + vbCritical + vbYesNo + vbDefaultButton2, "消息")
                If ResultCode = vbNo Then
                    NPrintPriceColor.Focus()
                    NPrintPriceColor.Value = 200
                    Exit Sub
                End If
            End If
        End If
        Dim TReplaceDocPrintMAXNum As Integer = 0
        If ChReplacePrint.Checked And ChWordToPdf.Checked = False Then

            ' One replacement record per line, split on carriage returns; GetUpperBound gives the
            ' last index, one less than the number of records.
            TReplaceDocPrintList = TReplacePrintList.Text.Trim().Split(Chr(13))
            TReplaceDocPrintMAXNum = TReplaceDocPrintList.GetUpperBound(0)
            If TReplaceDocPrintMAXNum < 10 Then
                MsgBox("替换打印只是需要添加不少于10条的替换记录列表！", vbCritical, "消息")
                TReplacePrintList.SelectAll()
                TReplacePrintList.Focus()
                Exit Sub
            End If
        End If
        ' Mono's PrinterSettings throws for a name no printer has (.NET only leaves IsValid false).
        On Error Resume Next
        ' The same PrinterSettings is checked for the main printer and then, with colour
        ' splitting, renamed to the colour printer. It keeps the last name, so in that case its
        ' later CanDuplex checks refer to the colour printer.
        Dim vpn As New PrinterSettings
        vpn.PrinterName = CmbPrinters.Text
        If vpn.IsValid = False And ChWordToPdf.Checked = False Then
            MsgBox("本次打印所选择的打印机未就绪，请检查打印机连接线、电源开启情况！", vbCritical, "消息")
            ' Index 0 is not a real printer, so the selection is moved to index 1 before focus
            ' returns.
            If CmbPrinters.SelectedIndex = 0 Then CmbPrinters.SelectedIndex = 1
            CmbPrinters.Focus()
            Exit Sub
        End If
        If ChWhiteBlackPrint.Checked And ChWordToPdf.Checked = False Then
            vpn.PrinterName = CmbColorPrinter.Text
            If vpn.IsValid = False Then
                MsgBox("本次打印所选择的打印机未就绪，请检查打印机连接线、电源开启情况！", vbCritical, "消息")
                CmbColorPrinter.Focus()
                Exit Sub
            End If
        End If
        ' Restores normal error raising after the printer checks, which ran with errors ignored.
        On Error GoTo 0
        Dim AsPrinterStatus As String
        ' The status text is matched below. Empty cases let the run go on. Blocking states write
        ' the reason into row 0's status cell and stop. Initialising and warming up poll once a
        ' second, with DoEvents, until the text changes, and the text a wait ends on is not
        ' matched again.
        AsPrinterStatus = GetPrinterStatusMessage(-1, CmbPrinters.Text)
        If ChWordToPdf.Checked = False Then
            Select Case AsPrinterStatus
                Case "就绪"
                Case "忙"

                Case "门开"
                    PageGrid.Rows(0).Cells(8).Value = "所选打印机【" & CmbPrinters.Text & "】机舱开启，请先关闭机舱再继续！"
                    MsgBox("打印机机舱被开启，其合闭上打印机机舱！", vbCritical, "消息")
                    Exit Sub
                Case "错误"
                    PageGrid.Rows(0).Cells(8).Value = "打印机故障，即检查排查以恢复！"
                    MsgBox("打印机故障，即检查排查以恢复！", vbCritical, "消息")
                    Exit Sub
                Case "初始化"
                    PageGrid.Rows(0).Cells(8).Value = "初始化中...请稍候"
                    Do
                        Thread.Sleep(1000)
                        AsPrinterStatus = GetPrinterStatusMessage(-1, CmbPrinters.Text)
                        Application.DoEvents()
                    Loop Until AsPrinterStatus <> "初始化"
                Case "打印中"

                Case "须手工送纸"
                    PageGrid.Rows(0).Cells(8).Value = "请人工双面打印时人工送纸打印反面！"
                    MsgBox("请人工双面打印时人工送纸打印反面！", vbInformation, "消息")
                    Exit Sub
                Case "无墨粉"
                    PageGrid.Rows(0).Cells(8).Value = "所选打印机【" & CmbPrinters.Text & "】无墨盒!"
                    MsgBox("请先安装墨盒！", vbCritical, "消息")
                    Exit Sub
                Case "打印机不存在"
                    PageGrid.Rows(0).Cells(8).Value = "所选打印机【" & CmbPrinters.Text & "】打印机不存在!"
                    MsgBox("所选打印机【" & CmbPrinters.Text & "】不存在了，请刷新或检查核对或更换！", vbCritical, "消息")
                    Exit Sub
                Case "脱机"
                    PageGrid.Rows(0).Cells(8).Value = "所选打印机【" & CmbPrinters.Text & "】处于脱机状态，请先开机或者联机或恢复网络畅通和共享！"
                    MsgBox("所选打印机【" & CmbPrinters.Text & "】处于脱机状态，请先开机或者联机或恢复网络畅通和共享！", vbCritical, "消息")
                    Exit Sub
                Case "内存益处"

                Case "纸盒满"
                    PageGrid.Rows(0).Cells(8).Value = "纸盒已打印满，请取走已打印的资料！"
                    MsgBox("纸盒已打印满，请取走已打印的资料！", vbCritical, "消息")
                    Exit Sub
                Case "当前页无法打印"

                Case "卡纸"
                    PageGrid.Rows(0).Cells(8).Value = "卡纸了，请取走卡纸后再继续！"
                    MsgBox("卡纸了，请取走卡纸后再继续！", vbCritical, "消息")
                    Exit Sub
                Case "缺纸"
                    PageGrid.Rows(0).Cells(8).Value = "打印纸用尽，请补充打印纸后再继续！"
                    MsgBox("打印纸用尽，请补充打印纸后再继续！", vbCritical, "消息")
                    Exit Sub
                Case "打印纸问题"

                Case "暂停"

                Case "正在删除"

                Case "正在打印中..."

                Case "正在处理中..."

                Case "墨粉不足"
                    PageGrid.Rows(0).Cells(8).Value = "打印墨粉不足，请补充墨粉或更换墨盒后再继续！"
                    MsgBox("打印墨粉不足，请补充墨粉或更换墨盒后再继续！", vbCritical, "消息")
                    Exit Sub
                Case "须用户干预"
                    MsgBox("请按打印机报告的要求处理后再行恢复打印！", vbCritical, "消息")
                    Exit Sub
                Case "等待中..."

                Case "预热中..."
                    PageGrid.Rows(0).Cells(8).Value = "打印机预热等待中..."
                    Do
                        Thread.Sleep(1000)
                        AsPrinterStatus = GetPrinterStatusMessage(-1, CmbPrinters.Text)
                        Application.DoEvents()
                    Loop Until AsPrinterStatus <> "预热中..."
                Case "未知状态"
                    MsgBox("所选打印机【" & CmbPrinters.Text & "】发生未知故障，请先排查故障并恢复之后再行打印！", vbCritical, "消息")
                    Exit Sub
            End Select
        End If
        If ChWhiteBlackPrint.Checked And ChWordToPdf.Checked = False Then
            ' Same status handling for the colour printer, run only when colour pages are split
            ' out.
            AsPrinterStatus = GetPrinterStatusMessage(-1, CmbColorPrinter.Text)
            Select Case AsPrinterStatus
                Case "就绪"
                Case "忙"

                Case "门开"
                    PageGrid.Rows(0).Cells(8).Value = "所选打印机【" & CmbColorPrinter.Text & "】机舱开启，请先关闭机舱再继续！"
                    MsgBox("打印机机舱被开启，其合闭上打印机机舱！", vbCritical, "消息")
                    Exit Sub
                Case "错误"
                    PageGrid.Rows(0).Cells(8).Value = "打印机故障，即检查排查以恢复！"
                    MsgBox("打印机故障，即检查排查以恢复！", vbCritical, "消息")
                    Exit Sub
                Case "初始化"
                    PageGrid.Rows(0).Cells(8).Value = "初始化中...请稍候"
                    Do
                        Thread.Sleep(1000)
                        AsPrinterStatus = GetPrinterStatusMessage(-1, CmbColorPrinter.Text)
                        Application.DoEvents()
                    Loop Until AsPrinterStatus <> "初始化"
                Case "打印中"

                Case "须手工送纸"
                    PageGrid.Rows(0).Cells(8).Value = "请人工双面打印时人工送纸打印反面！"
                    MsgBox("请人工双面打印时人工送纸打印反面！", vbInformation, "消息")
                    Exit Sub
                Case "无墨粉"
                    PageGrid.Rows(0).Cells(8).Value = "所选打印机【" & CmbColorPrinter.Text & "】无墨盒!"
                    MsgBox("请先安装墨盒！", vbCritical, "消息")
                    Exit Sub
                Case "打印机不存在"
                    PageGrid.Rows(0).Cells(8).Value = "所选打印机【" & CmbColorPrinter.Text & "】打印机不存在!"
                    MsgBox("所选打印机【" & CmbColorPrinter.Text & "】不存在了，请刷新或检查核对或更换！", vbCritical, "消息")
                    Exit Sub
                Case "脱机"
                    PageGrid.Rows(0).Cells(8).Value = "所选打印机【" & CmbColorPrinter.Text & "】处于脱机状态，请先开机或者联机或恢复网络畅通和共享！"
                    MsgBox("所选打印机【" & CmbColorPrinter.Text & "】处于脱机状态，请先开机或者联机或恢复网络畅通和共享！", vbCritical, "消息")
                    Exit Sub
                Case "内存益处"

                Case "纸盒满"
                    PageGrid.Rows(0).Cells(8).Value = "纸盒已打印满，请取走已打印的资料！"
                    MsgBox("纸盒已打印满，请取走已打印的资料！", vbCritical, "消息")
                    Exit Sub
                Case "当前页无法打印"

                Case "卡纸"
                    PageGrid.Rows(0).Cells(8).Value = "卡纸了，请取走卡纸后再继续！"
                    MsgBox("卡纸了，请取走卡纸后再继续！", vbCritical, "消息")
                    Exit Sub
                Case "缺纸"
                    PageGrid.Rows(0).Cells(8).Value = "打印纸用尽，请补充打印纸后再继续！"
                    MsgBox("打印纸用尽，请补充打印纸后再继续！", vbCritical, "消息")
                    Exit Sub
                Case "打印纸问题"

                Case "暂停"

                Case "正在删除"

                Case "正在打印中..."

                Case "正在处理中..."

                Case "墨粉不足"
                    PageGrid.Rows(0).Cells(8).Value = "打印墨粉不足，请补充墨粉或更换墨盒后再继续！"
                    MsgBox("打印墨粉不足，请补充墨粉或更换墨盒后再继续！", vbCritical, "消息")
                    Exit Sub
                Case "须用户干预"
                    MsgBox("请按打印机报告的要求处理后再行恢复打印！", vbCritical, "消息")
                    Exit Sub
                Case "等待中..."

                Case "预热中..."
                    PageGrid.Rows(0).Cells(8).Value = "打印机预热等待中..."
                    Do
                        Thread.Sleep(1000)
                        AsPrinterStatus = GetPrinterStatusMessage(-1, CmbColorPrinter.Text)
                        Application.DoEvents()
                    Loop Until AsPrinterStatus <> "预热中..."
                Case "未知状态"
                    MsgBox("所选打印机【" & CmbColorPrinter.Text & "】发生未知故障，请先排查故障并恢复之后再行打印！", vbCritical, "消息")
                    Exit Sub
            End Select
        End If
        ' Reverse row order: start at the last row and step back to row 0.
        If ChReversePrint.Checked Then
            NN = PageGrid.Rows.Count - 1 : MM = 0 : DD = -1
        End If
        Dim printerName, ColorPrinterName, outfile, StrFormat As String
        printerName = CmbPrinters.Text
        ColorPrinterName = CmbColorPrinter.Text
        ' With one printer for both kinds of page, colour pages go to the main printer's name.
        If SamePrinterTow Then ColorPrinterName = printerName
        Dim PrintPrice, PrintPriceColor As Single
        PrintPrice = NPrintPrice.Value
        PrintPriceColor = NPrintPriceColor.Value
        Dim TTotalPage, IN_PGS_MIN_MAX As String
        Dim DocSrcFileFullPath, DocSrcFileExtName As String
        Dim NewBinddedPageList As String
        DocSrcFileExtName = ""
        NewBinddedPageList = ""
        Dim IN_PGS() As String
        Dim PageCount As Integer
        Dim TPrintRange() As String, TFrontPageNum, TEndPageNum As Integer
        Dim TRPgC As Integer
        TEndPageNum = 0
        Dim AsTurnPageTo As Integer
        Dim TFrontPage() As String
        Dim TAsTurnPageTo() As String
        Dim TAsTurnPageToNum() As String
        Dim FPNum As Integer
        Dim EndPageNum As Integer
        Dim TNewPrinterName, TNewDuplexMode, TTmpPCols, TTmpLs() As String
        Dim TTmpLsCount As Integer
        ' TDualRange holds "first-last" for the duplex span of range mode 11. The first number is
        ' read here and the second under On Error Resume Next, since the text may have no dash;
        ' both are read again for each file further on.
        TFrontPage = TDualRange.Text.Trim().Split("-")
        FPNum = Val(TFrontPage(0))
        EndPageNum = 0
        Dim FPagesCount As Integer = 0, EndPagesCount As Integer = 0


        On Error Resume Next
        EndPageNum = Val(TFrontPage(1))
        ' A run that is not validated is first offered the login; if it stays unvalidated, the
        ' limits checked at the end of each pass and row cut it short.
        If IsValidated = False Then
            VIPLogin(IsValidated, "请尚未登录VIP会员，则只打印列表中前几个文件后将自动提前终止发送打印任务！")

        End If
        ' Puts the form into the printing state; no Exit Sub follows, so the run ends at the
        ' matching SetControlsState(False).
        SetControlsState(True)

        ' Back page from a separate file (insert modes 4 to 7), loaded once before the loop, with
        ' a Word file first saved as Print.pdf under AppPath. Mode 4 takes the first page and 5
        ' the last. Mode 6 takes page NPrintInsert counted from the front, where 0 or past the end
        ' gives the last page. Mode 7 counts from the back: on 10 pages, 3 gives page 8, 0 gives
        ' page 10 and 12 gives page 1.
        If ChBindBackPage.Checked And CmbPrintInsertPage.SelectedIndex > 3 And ChWordToPdf.Checked = False Then '绑定封底打印
            Dim TotalBPgC As Integer = 0

            ' Contains rather than equality, so .doc, .docx and .docm all go through Aspose.Words.
            Dim FeiZhi As String = System.IO.Path.GetExtension(LBackPage.Text).ToLower()
            If FeiZhi.Contains(".doc") Then
                Dim DO_W_BackPage As New Aspose.Words.Document(LBackPage.Text)
                DO_W_BackPage.Save(AppPath & "/Print.pdf", Aspose.Words.SaveFormat.Pdf)
                DO_W_BackPage = Nothing
                AsInvertDoc = New Aspose.Pdf.Document(AppPath & "/Print.pdf")
            Else
                AsInvertDoc = New Aspose.Pdf.Document(LBackPage.Text)
            End If
            TotalBPgC = AsInvertDoc.Pages.Count
            Select Case CmbPrintInsertPage.SelectedIndex
                Case 4
                    AsBackPage = AsInvertDoc.Pages.Item(1)
                Case 5
                    AsBackPage = AsInvertDoc.Pages.Item(TotalBPgC)
                Case 6
                    Dim TTotalFrontPC As Integer = NPrintInsert.Value
                    If TTotalFrontPC = 0 Or TTotalFrontPC > TotalBPgC Then TTotalFrontPC = TotalBPgC
                    AsBackPage = AsInvertDoc.Pages.Item(TTotalFrontPC)
                Case 7
                    Dim TTotalFrontPC As Integer = NPrintInsert.Value : Dim TTotalEndPC As Integer
                    If TTotalFrontPC > TotalBPgC Then
                        TTotalFrontPC = 1
                    Else
                        If TTotalFrontPC = 0 Then
                            TTotalFrontPC = TotalBPgC
                        Else
                            TTotalFrontPC = TotalBPgC - TTotalFrontPC + 1
                        End If
                    End If
                    AsBackPage = AsInvertDoc.Pages.Item(TTotalFrontPC)
            End Select
        End If
        ' WhiteCopies adds up pages times copies sent in the colour pass; PrintCompleteCount does
        ' the same for the main printer.
        Dim WhiteCopies As Integer = 0, PrintCompleteCount As Integer = 0
        Dim SncTo1, SncTo2 As Double
        ' Serial range: without increment printing there is a single pass with SncTo1. With it,
        ' the bounds are put in order, so a start of 9 and an end of 5 run passes 5 to 9.
        SncTo1 = NPrintStartNo.Value : SncTo2 = NPrintEndNo.Value
        If ChIncrementPrint.Checked = False Then
            SncTo2 = SncTo1
        Else
            If SncTo1 > SncTo2 Then SncTo2 = NPrintStartNo.Value : SncTo1 = NPrintEndNo.Value

        End If
        Dim TTokenStr As String
        ' Replace printing overrides the range. The list, split on CRLF or LF, gives passes 0 to
        ' its last index, and each pass takes the line at FileOpendIndex - SncTo1, so 12 lines
        ' make 12 passes.
        If ChReplacePrint.Checked And ChWordToPdf.Checked = False Then
            TTokenStr = TReplacePrintList.Text.Trim()
            If TTokenStr.EndsWith(Chr(13) & Chr(10)) Then
                TTokenStr = Strings.Left(TTokenStr, (TTokenStr.Length - 1))
            End If
            TTokenToolsWords = TTokenStr.Split({vbCrLf, vbLf}, StringSplitOptions.None)
            SncTo1 = 0 : SncTo2 = TTokenToolsWords.GetUpperBound(0)
        End If
        MenuPause.Enabled = True : MenuResume.Enabled = True
        MenuPause.Visible = True : MenuResume.Visible = True : MenuDel.Visible = True
        For RI = NN To MM Step DD
            Dim TaskTotalPageCount As Integer = 0

            ' Progress by row index; after each sent pass it is worked out again from
            ' PrtIndexCount.
            PrintProgressBar.Value = (RI + 1) / PageGrid.Rows.Count * 100

            On Error Resume Next
            ' At row 0, RI - 1 is -1; the error it raises is passed over under On Error Resume
            ' Next and the current row is still selected.
            PageGrid.Rows(RI - 1).Selected = False : PageGrid.Rows(RI).Selected = True
            PageGrid.FirstDisplayedScrollingRowIndex = RI
            ' Full path from cell 3 (folder), cell 1 (name) and cell 2 (extension); cell 2 alone
            ' decides whether the file goes through Aspose.Words.
            DocSrcFileFullPath = PageGrid.Rows(RI).Cells(3).Value & "/" & PageGrid.Rows(RI).Cells(1).Value & "." & PageGrid.Rows(RI).Cells(2).Value
            DocSrcFileExtName = PageGrid.Rows(RI).Cells(2).Value

            If DocSrcFileExtName.ToLower.Contains("doc") Or ChWordToPdf.Checked Then

                Dim doc As New Aspose.Words.Document(DocSrcFileFullPath)
                If ChWordToPdf.Checked Then
                    ' Saves the PDF under the row's name in the output folder. Error 61, which the
                    ' message treats as a full disk, repeats the save after the prompt, and Cancel
                    ' sets GetPrintingInfos.Abort and leaves the loop; the GoTo then skips
                    ' printing for this row.
                    Do
                        On Error Resume Next
                        doc.Save(TOutputDir.Text & "/" & PageGrid.Rows(RI).Cells(1).Value & ".pdf", Aspose.Words.SaveFormat.Pdf)
                        If Err.Number = 61 And GetPrintingInfos.Abort = False Then
                            ResultCode = MsgBox(TOutputDir.Text.Substring(0, 1) & "盘磁盘空间不足，请释放磁盘空间后重试保存！", vbCritical + vbQuestion + vbOKCancel + vbYesNo, "消息")
                            If ResultCode = vbCancel Then GetPrintingInfos.Abort = True : Exit Do
                        End If
                    Loop While Err.Number = 61

                    GoTo NextDocFile

                End If
                On Error Resume Next
                ' A Word file to be printed becomes TmpPrint.pdf under AppPath, and the path is
                ' pointed at it so each pass below reopens the converted PDF; the next Word row
                ' overwrites the file.
                doc.Save(AppPath & "/TmpPrint.pdf", Aspose.Words.SaveFormat.Pdf)

                DocSrcFileFullPath = AppPath & "/TmpPrint.pdf"
                doc = Nothing

            End If
            ' One pass per serial number or replacement line; with neither mode on, SncTo1 equals
            ' SncTo2 and there is a single pass.
            For FileOpendIndex = SncTo1 To SncTo2
                Dim DualSplitPageCOUNTS As Integer
                ' Reopened on every pass because token replacement, page filtering and the colour
                ' split below all change AsTitleDoc; reusing it would leave the previous serial
                ' number where the token was.
                ' A file that does not open ends its row, its status cell saying why.
                Err.Clear()
                AsFileDoc = New Aspose.Pdf.Document(DocSrcFileFullPath) : AsTitleDoc = AsFileDoc
                If Err.Number <> 0 Then PageGrid.Rows(RI).Cells(8).Value = Err.Description : GoTo NextDocFile
                AsTitleDoc.Decrypt()
                ' Page count of the whole file; the range modes, reversing and colour split below
                ' index pages by it.
                TTotalPage = AsTitleDoc.Pages.Count
                If ChIncrementPrint.Checked Or ChReplacePrint.Checked Then
                    Dim TReplWords As String
                    Dim TCurrtRTxt As String
                    Dim aRepL As Aspose.Words.Replacing.ReplaceAction
                    Dim AsAbsorber As Aspose.Pdf.Text.TextFragmentAbsorber
                    Dim AsePage As Aspose.Pdf.Page
                    Dim RbTMP As String
                    Dim AsMatch As System.Text.RegularExpressions.Match
                    TReplWords = ""
                    Dim NPg As Integer
                    RbTMP = TPrintToken.Text
                    ' NPg is the page holding the token: 0 or past the end means the last page,
                    ' and a negative value counts back, so -3 on 10 pages gives page 7, never
                    ' below page 1.
                    NPg = NPrintPageNo.Value

                    If NPg = 0 Or NPg > TTotalPage Then NPg = TTotalPage
                    If NPg < 0 Then
                        NPg = TTotalPage + NPg
                        If NPg < 1 Then NPg = 1
                    End If
                    AsePage = AsTitleDoc.Pages.Item(NPg)
                    If ChIncrementPrint.Checked Then

                        ' Serial text is padded with leading zeros to NPrintNoBits digits, so pass
                        ' 7 with 4 digits gives "0007"; a digit count of 0, or a number already
                        ' that long, is used as it is.
                        TReplWords = "00000000000000000" & FileOpendIndex
                        If NPrintNoBits.Value = 0 Or FileOpendIndex.ToString().Length >= NPrintNoBits.Value Then
                            TReplWords = FileOpendIndex
                        Else
                            TReplWords = Strings.Right(TReplWords, NPrintNoBits.Value)
                        End If
                    Else
                        If ChReplacePrint.Checked Then
                            TReplWords = TTokenToolsWords(FileOpendIndex - SncTo1)
                        End If
                    End If

                    ' Collects the text fragments on page NPg. The first fragment containing the
                    ' token, compared without case, has its last occurrence replaced and the
                    ' search stops, so one occurrence per document changes; a token split across
                    ' two fragments matches neither.
                    AsAbsorber = New Aspose.Pdf.Text.TextFragmentAbsorber()
                    AsTitleDoc.Pages.Item(NPg).Accept(AsAbsorber)

                    For Each AsFragment As TextFragment In AsAbsorber.TextFragments

                        TCurrtRTxt = AsFragment.Text
                        Pos = InStrRev(TCurrtRTxt.ToLower, RbTMP.ToLower)
                        If Pos <> 0 Then
                            ' InStrRev gives a 1-based position: for "No.XX-1" with token "xx",
                            ' Pos is 4 and the text becomes "No." & "0007" & "-1".
                            TCurrtRTxt = Strings.Left(TCurrtRTxt, Pos - 1) & TReplWords & Mid(TCurrtRTxt, Pos + RbTMP.Length)
                            AsFragment.Text = TCurrtRTxt
                            Exit For
                        End If


                    Next
                End If
                ' Back page from the opened document (insert modes 0 to 3), taken before range
                ' filtering, so its numbers count in the full file. Mode 0 takes the last page, 1
                ' the first, 2 page NPrintInsert from the front and 3 from the back, clamped as in
                ' modes 6 and 7. A page edited by the token replacement carries the new text.
                If ChBindBackPage.Checked And CmbPrintInsertPage.SelectedIndex <= 3 Then '绑定封底打印
                    Select Case CmbPrintInsertPage.SelectedIndex
                        Case 0
                            AsBackPage = AsTitleDoc.Pages.Item(TTotalPage)
                        Case 1
                            AsBackPage = AsTitleDoc.Pages.Item(1)
                        Case 2
                            Dim TTotalFrontPC As Integer = NPrintInsert.Value
                            If TTotalFrontPC = 0 Or TTotalFrontPC > TTotalPage Then TTotalFrontPC = TTotalPage
                            AsBackPage = AsTitleDoc.Pages.Item(TTotalFrontPC)
                        Case 3
                            Dim TTotalFrontPC As Integer = NPrintInsert.Value : Dim TTotalEndPC As Integer
                            If TTotalFrontPC > TTotalPage Then
                                TTotalFrontPC = 1
                            Else
                                If TTotalFrontPC = 0 Then
                                    TTotalFrontPC = TTotalPage
                                Else
                                    TTotalFrontPC = TTotalPage - TTotalFrontPC + 1
                                End If
                            End If
                            AsBackPage = AsTitleDoc.Pages.Item(TTotalFrontPC)
                    End Select

                End If

                ' FPNum and EndPageNum are taken from the dual range again for each file, then
                ' clamped to its page count.
                FPNum = Val(TFrontPage(0)) : EndPageNum = If(TFrontPage.Length > 1, Val(TFrontPage(1)), 0)
                ' Out-of-range ends become the last page and the pair is put in order: "8-3" on 10
                ' pages gives 3 to 8, and "3" alone gives 3 to 10.
                If FPNum < 1 Or FPNum > TTotalPage Then FPNum = TTotalPage
                If EndPageNum < 1 Or EndPageNum > TTotalPage Then EndPageNum = TTotalPage

                If FPNum > EndPageNum Then
                    TEndPageNum = FPNum
                    FPNum = EndPageNum
                    EndPageNum = TEndPageNum
                End If

                ' Count for range mode 9 (last N pages), from the numeric start of TPrintPageRange
                ' with the sign dropped. Below 2, or not below the page count, it falls back to 2:
                ' on 10 pages "4" keeps pages 7 to 10 and "15" keeps 9 and 10.
                DualSplitPageCOUNTS = Math.Abs(Val(TPrintPageRange.Text))
                If DualSplitPageCOUNTS < 2 Or DualSplitPageCOUNTS >= TTotalPage Then DualSplitPageCOUNTS = 2

                PageGrid.Rows(RI).Cells(4).Value = TTotalPage

                ' Target page for range option 6: 0 or past the end means the last page, a positive
                ' value is that page; a negative value counts back, e.g. -2 on 10 pages gives page 8,
                ' never below page 1.
                TEndPageNum = Val(TPrintPageRange.Text)

                If TEndPageNum = 0 Or TEndPageNum > TTotalPage Then
                    TEndPageNum = TTotalPage
                ElseIf TEndPageNum < 0 Then
                    TEndPageNum = TTotalPage + TEndPageNum

                    If TEndPageNum < 1 Then TEndPageNum = 1
                End If
                ' Blank entries from GetPageRanges are dropped and the rest rejoined with commas,
                ' so TPrintRange and TRPgC, its last index, cover only real entries for mode 5.
                TPrintRange = GetPageRanges(TPrintPageRange.Text, TTotalPage)
                NewBinddedPageList = ""
                For DRgI = 0 To TPrintRange.GetUpperBound(0)
                    If TPrintRange(DRgI).Trim() <> "" Then NewBinddedPageList = NewBinddedPageList & TPrintRange(DRgI).Trim() & ","
                Next
                If NewBinddedPageList.EndsWith(",") Then NewBinddedPageList = NewBinddedPageList.Substring(0, NewBinddedPageList.Length - 1)
                TPrintRange = NewBinddedPageList.Split(",")
                TRPgC = TPrintRange.GetUpperBound(0)

                ' The first entry's "from-to" bounds range mode 10. A 0 becomes the last page,
                ' values are kept at least 1 and put in order, so "9-4" gives pages 4 to 9.
                TAsTurnPageTo = NewBinddedPageList.Split(",")
                TAsTurnPageToNum = TAsTurnPageTo(0).Split("-")
                FPagesCount = Val(TAsTurnPageToNum(0))
                If FPagesCount = 0 Then FPagesCount = TTotalPage
                If FPagesCount < 1 Then FPagesCount = 1
                EndPagesCount = Val(TAsTurnPageToNum(1))
                If EndPagesCount = 0 Then EndPagesCount = TTotalPage
                If EndPagesCount < 1 Then EndPagesCount = 1
                Dim TTmpPageNum As Integer
                If FPagesCount > EndPagesCount Then TTmpPageNum = FPagesCount : FPagesCount = EndPagesCount : EndPagesCount = TTmpPageNum

                '1. Create PageSettings object
                Dim psPrint As New PrinterSettings()
                ' New settings on each pass for the main printer, with zero margins and an A4 page
                ' size; copies, collation and duplex are set on psPrint later in the pass.
                Dim vStartPrint As New PageSettings(psPrint)
                Dim PMPV As New PdfViewer
                vStartPrint.Margins.Bottom = 0 : vStartPrint.Margins.Top = 0
                vStartPrint.Margins.Left = 0 : vStartPrint.Margins.Right = 0


                psPrint.PrinterName = printerName
                vStartPrint.PaperSize = New System.Drawing.Printing.PaperSize("A4", 827, 1169)
                If ChWhiteBlackPrint.Checked Then

                    ' Settings for the colour pass after the label below, naming the colour
                    ' printer, or the main one when SamePrinterTow.
                    psWhitePrint = New PrinterSettings()
                    Dim vStartWhitePrint As New PageSettings(psWhitePrint)
                    Dim PMWPV As New PdfViewer

                    vStartWhitePrint.Margins.Bottom = 0 : vStartWhitePrint.Margins.Top = 0
                    vStartWhitePrint.Margins.Left = 0 : vStartWhitePrint.Margins.Right = 0


                    vStartWhitePrint.PaperSize = New System.Drawing.Printing.PaperSize("A4", 827, 1169)
                    psWhitePrint.PrinterName = ColorPrinterName
                End If
                ' Range modes: 0 keeps all pages; 1 even pages; 2 odd pages; 3 pages with at least
                ' one placed image; 4 pages with at least one table; 5 pages inside any listed
                ' range; 6 page TEndPageNum; 7 the first page; 8 the last; 9 the last
                ' DualSplitPageCOUNTS pages; 10 the first range's span; 11 three parts for duplex.
                ' Each filter copies pages into a new AsInvertDoc that replaces AsTitleDoc, so
                ' mode 1 on 5 pages keeps pages 2 and 4.
                Select Case CmbPrintRange.SelectedIndex
                    Case 0

                    Case 1
                        AsInvertDoc = New Aspose.Pdf.Document
                        For IXD As Integer = 1 To TTotalPage
                            If IXD Mod 2 = 0 Then AsInvertDoc.Pages.Add(AsTitleDoc.Pages.Item(IXD))
                            Application.DoEvents()
                        Next
                        AsTitleDoc = AsInvertDoc

                    Case 2
                        AsInvertDoc = New Aspose.Pdf.Document
                        For IXD As Integer = 1 To TTotalPage
                            If IXD Mod 2 = 1 Then AsInvertDoc.Pages.Add(AsTitleDoc.Pages.Item(IXD))
                            Application.DoEvents()
                        Next
                        AsTitleDoc = AsInvertDoc
                    Case 3
                        AsInvertDoc = New Aspose.Pdf.Document
                        For IXD As Integer = 1 To TTotalPage
                            Dim vTextAbsorber As Aspose.Pdf.ImagePlacementAbsorber
                            vTextAbsorber = New Aspose.Pdf.ImagePlacementAbsorber()
                            vTextAbsorber.Visit(AsTitleDoc.Pages(IXD))
                            If vTextAbsorber.ImagePlacements.Count <> 0 Then
                                AsInvertDoc.Pages.Add(AsTitleDoc.Pages.Item(IXD))
                            End If
                            Application.DoEvents()
                        Next
                        AsTitleDoc = AsInvertDoc
                    Case 4
                        AsInvertDoc = New Aspose.Pdf.Document
                        For IXD As Integer = 1 To TTotalPage
                            Dim vTextTableAbsorber As Aspose.Pdf.Text.TableAbsorber
                            vTextTableAbsorber = New Aspose.Pdf.Text.TableAbsorber()
                            vTextTableAbsorber.Visit(AsTitleDoc.Pages(IXD))
                            If vTextTableAbsorber.TableList.Count <> 0 Then
                                AsInvertDoc.Pages.Add(AsTitleDoc.Pages.Item(IXD))
                            End If
                            Application.DoEvents()
                        Next
                        AsTitleDoc = AsInvertDoc
                    Case 5
                        AsInvertDoc = New Aspose.Pdf.Document
                        For IXD As Integer = 1 To TTotalPage
                            ' A page is kept once it falls inside any entry, so overlapping
                            ' entries do not add it twice, and pages keep file order whatever
                            ' order the entries are in.
                            For TRI = 0 To TRPgC
                                TAsTurnPageToNum = TPrintRange(TRI).Split("-")
                                If IXD >= Val(TAsTurnPageToNum(0)) And IXD <= Val(TAsTurnPageToNum(1)) Then

                                    AsInvertDoc.Pages.Add(AsTitleDoc.Pages.Item(IXD))
                                    Exit For
                                End If
                            Next
                            Application.DoEvents()
                        Next
                        AsTitleDoc = AsInvertDoc
                    Case 6
                        AsInvertDoc = New Aspose.Pdf.Document
                        AsInvertDoc.Pages.Add(AsTitleDoc.Pages.Item(TEndPageNum))
                        AsTitleDoc = AsInvertDoc
                    Case 7
                        AsInvertDoc = New Aspose.Pdf.Document
                        AsInvertDoc.Pages.Add(AsTitleDoc.Pages.Item(1))
                        AsTitleDoc = AsInvertDoc
                    Case 8
                        AsInvertDoc = New Aspose.Pdf.Document
                        AsInvertDoc.Pages.Add(AsTitleDoc.Pages.Item(TTotalPage))
                        AsTitleDoc = AsInvertDoc
                    Case 9
                        AsInvertDoc = New Aspose.Pdf.Document
                        Dim PgIX As Integer = TTotalPage - DualSplitPageCOUNTS + 1
                        For IXD As Integer = PgIX To TTotalPage
                            AsInvertDoc.Pages.Add(AsTitleDoc.Pages.Item(IXD))
                            Application.DoEvents()
                        Next
                        AsTitleDoc = AsInvertDoc
                    Case 10

                        AsInvertDoc = New Aspose.Pdf.Document
                        For IXD = FPagesCount To EndPagesCount
                            AsInvertDoc.Pages.Add(AsTitleDoc.Pages.Item(IXD))
                            Application.DoEvents()
                        Next
                        AsTitleDoc = AsInvertDoc

                    Case 11

                        AsInvertDoc = New Aspose.Pdf.Document
                        AsDualDoc = New Aspose.Pdf.Document
                        AsBackDoc = New Aspose.Pdf.Document
                        AsOutDoc = New Aspose.Pdf.Document
                        ' Mode 11 splits around the TDualRange span: pages before FPNum go to
                        ' AsBackDoc, FPNum to EndPageNum to AsDualDoc and the rest to AsOutDoc, so
                        ' "3-6" on 10 pages gives 1-2, 3-6 and 7-10. AsTitleDoc is disposed and
                        ' cleared, and later steps work on the three parts.
                        For IXD = 1 To FPNum - 1

                            AsBackDoc.Pages.Add(AsTitleDoc.Pages.Item(IXD))
                            Application.DoEvents()
                        Next

                        For IXD = FPNum To EndPageNum

                            AsDualDoc.Pages.Add(AsTitleDoc.Pages.Item(IXD))

                            Application.DoEvents()
                        Next
                        For IXD As Integer = EndPageNum + 1 To TTotalPage

                            AsOutDoc.Pages.Add(AsTitleDoc.Pages.Item(IXD))
                            Application.DoEvents()

                        Next

                        AsTitleDoc.Dispose()
                        AsTitleDoc = Nothing

                End Select
                ' In mode 11 each part is reversed on its own, so the three are still sent in part
                ' order; otherwise the whole document is rebuilt from index TTotalPage down to 1.
                If ChPrintInvert.Checked Then
                    If CmbPrintRange.SelectedIndex = 11 Then
                        Dim TPgIs As Integer = 0
                        AsInvertDoc = New Aspose.Pdf.Document

                        On Error Resume Next
                        TPgIs = AsBackDoc.Pages.Count()
                        For IN_Pg = TPgIs To 1 Step -1
                            On Error Resume Next
                            AsInvertDoc.Pages.Add(AsBackDoc.Pages.Item(IN_Pg))
                            Application.DoEvents()
                        Next
                        AsBackDoc = AsInvertDoc
                        AsInvertDoc = New Aspose.Pdf.Document
                        On Error Resume Next
                        TPgIs = AsDualDoc.Pages.Count()

                        For IN_Pg = TPgIs To 1 Step -1
                            On Error Resume Next
                            AsInvertDoc.Pages.Add(AsDualDoc.Pages.Item(IN_Pg))
                            Application.DoEvents()
                        Next
                        AsDualDoc = AsInvertDoc
                        AsInvertDoc = New Aspose.Pdf.Document


                        On Error Resume Next
                        TPgIs = AsOutDoc.Pages.Count()

                        For IN_Pg = TPgIs To 1 Step -1
                            On Error Resume Next
                            AsInvertDoc.Pages.Add(AsOutDoc.Pages.Item(IN_Pg))
                            Application.DoEvents()
                        Next
                        AsOutDoc = AsInvertDoc
                    Else
                        AsInvertDoc = New Aspose.Pdf.Document
                        For IN_Pg As Integer = TTotalPage To 1 Step -1
                            AsInvertDoc.Pages.Add(AsTitleDoc.Pages.Item(IN_Pg))
                            Application.DoEvents()
                        Next
                        AsTitleDoc = AsInvertDoc

                    End If
                End If


                If ChWhiteBlackPrint.Checked Then
                    AsInvertDoc = New Aspose.Pdf.Document

                    For IN_Pg As Integer = TTotalPage To 1 Step -1
                        ' Pages whose ColorType is Rgb are moved, walking back from the last page,
                        ' into a new document that becomes AsInsertDoc for the colour printer,
                        ' while AsTitleDoc keeps the rest. Deleting from the back keeps lower
                        ' indices valid, and since pages are appended during that walk, the colour
                        ' document holds them last page first.
                        If AsTitleDoc.Pages.Item(IN_Pg).ColorType = Aspose.Pdf.ColorType.Rgb Then
                            AsInvertDoc.Pages.Add(AsTitleDoc.Pages.Item(IN_Pg))
                            AsTitleDoc.Pages.Delete(IN_Pg)
                        End If
                        Application.DoEvents()
                    Next

                    AsInsertDoc = AsInvertDoc
                End If
                ' AsInvertDoc is now the document printed, the colour pages or the bound back page's
                ' source, so it is let go, not disposed.
                AsInvertDoc = Nothing
                ' The bound back page follows every page of each document sent, so that duplex printing puts it
                ' on the back of each sheet.
                If ChBindBackPage.Checked Then
                    If ChWhiteBlackPrint.Checked Then
                        On Error Resume Next
                        ' Interleaves the back page X: it is appended, then inserted after each
                        ' earlier page working backwards, so A, B, C become A, X, B, X, C, X.
                        ' Inserting from the end leaves the positions of pages still to be handled
                        ' unchanged.
                        AsInsertDoc.Pages.Add(AsBackPage)
                        For IN_Pg = AsInsertDoc.Pages.Count - 2 To 1 Step -1
                            AsInsertDoc.Pages.Insert(IN_Pg + 1, AsBackPage)
                        Next
                    End If
                    ' In mode 11 each of the three parts gets its back pages the same way;
                    ' otherwise AsTitleDoc does.
                    If CmbPrintRange.SelectedIndex = 11 Then

                        On Error Resume Next
                        AsBackDoc.Pages.Add(AsBackPage)
                        For IN_Pg = AsBackDoc.Pages.Count - 2 To 1 Step -1
                            AsBackDoc.Pages.Insert(IN_Pg + 1, AsBackPage)
                        Next

                        On Error Resume Next
                        AsDualDoc.Pages.Add(AsBackPage)
                        For IN_Pg = AsDualDoc.Pages.Count - 2 To 1 Step -1
                            AsDualDoc.Pages.Insert(IN_Pg + 1, AsBackPage)
                        Next

                        On Error Resume Next
                        AsOutDoc.Pages.Add(AsBackPage)
                        For IN_Pg = AsOutDoc.Pages.Count - 2 To 1 Step -1
                            AsOutDoc.Pages.Insert(IN_Pg + 1, AsBackPage)
                        Next
                    Else
                        On Error Resume Next
                        AsTitleDoc.Pages.Add(AsBackPage)
                        For IN_Pg = AsTitleDoc.Pages.Count - 2 To 1 Step -1
                            AsTitleDoc.Pages.Insert(IN_Pg + 1, AsBackPage)
                        Next
                    End If
                End If
                If ChCustomCopies.Checked Then
                    ' Copies for this pass: the row's cell 6 when custom copies are on, with 0
                    ' read as 1; otherwise NPrintCopies.
                    ThisCopies = Val(PageGrid.Rows(RI).Cells(6).Value)
                    If ThisCopies = 0 Then ThisCopies = 1
                Else
                    ThisCopies = NPrintCopies.Value
                End If
                psPrint.Copies = ThisCopies
                psPrint.Collate = ChCollate.Checked

                ' Long-edge duplex only when asked for and vpn reports duplex support.
                If ChDualPage.Checked And vpn.CanDuplex = True Then
                    psPrint.Duplex = Duplex.Vertical

                End If

                psPrint.PrintRange = PrintRange.AllPages
                PMPV.AutoResize = True
                Dim vSkipped As Boolean = False
                Dim curSub As Thread, threadcount As Byte
                Dim LJP As Integer = 0, ICN As Integer = 0
                ' Mode 11 sends the three parts as separate jobs in order: the part before the
                ' span, then the span with duplex set on psPrint when vpn can duplex, then the
                ' part after it with simplex. Each part is saved to PrintPdf.pdf right before its
                ' StartPrint, and its pages times copies are added to the counters; the GoTo skips
                ' the single-document send.
                If CmbPrintRange.SelectedIndex = 11 Then
                    Do
                        GetPrintingInfos.JobIDs = ""
                        GetPrintingInfos.SubmittedDateTimes = ""
                        ' The job count, IDs and submit times come back through
                        ' GetPrinterStatusCodeInt's arguments; the loop waits at least one second
                        ' and goes on polling while 15 or more jobs are queued.
                        GetPrinterStatusCodeInt(psPrint.PrinterName, PrintTaskCount, GetPrintingInfos.JobIDs, GetPrintingInfos.SubmittedDateTimes)
                        Sleep(1000)
                        PageGrid.Rows(RI).Cells(8).Value = "打印队列过多，暂停中..."
                        Application.DoEvents()
                    Loop Until PrintTaskCount < 15
                    PageGrid.Rows(RI).Cells(8).Value = "打印任务部署中..."

                    vSkipped = True
                    On Error Resume Next
                    AsBackDoc.Save(AppPath + "/PrintPdf.pdf")
                    StartPrint(psPrint.PrinterName, AsBackDoc.Pages.Count, RI, ThisCopies, ChCollate.Checked, ChDualPage.Checked, NPrintPrice.Value)
                    vSkipped = False

                    On Error Resume Next
                    PrtTaskCount = PrtTaskCount + AsBackDoc.Pages.Count * ThisCopies
                    On Error Resume Next
                    TaskTotalPageCount = TaskTotalPageCount + AsBackDoc.Pages.Count * ThisCopies
                    On Error Resume Next
                    PrintCompleteCount = PrintCompleteCount + AsBackDoc.Pages.Count * ThisCopies
                    If vpn.CanDuplex Then
                        psPrint.Duplex = Duplex.Vertical

                    End If

                    On Error Resume Next
                    AsDualDoc.Save(AppPath + "/PrintPdf.pdf")
                    StartPrint(psPrint.PrinterName, AsDualDoc.Pages.Count, RI, ThisCopies, ChCollate.Checked, ChDualPage.Checked, NPrintPrice.Value)
                    On Error Resume Next
                    PrtTaskCount = PrtTaskCount + AsDualDoc.Pages.Count * ThisCopies
                    On Error Resume Next
                    TaskTotalPageCount = TaskTotalPageCount + AsDualDoc.Pages.Count * ThisCopies
                    On Error Resume Next
                    PrintCompleteCount = PrintCompleteCount + AsDualDoc.Pages.Count * ThisCopies


                    psPrint.Duplex = Duplex.Simplex
                    On Error Resume Next
                    AsOutDoc.Save(AppPath + "/PrintPdf.pdf")
                    StartPrint(psPrint.PrinterName, AsOutDoc.Pages.Count, RI, ThisCopies, ChCollate.Checked, ChDualPage.Checked, NPrintPrice.Value)
                    On Error Resume Next
                    PrtTaskCount = PrtTaskCount + AsOutDoc.Pages.Count * ThisCopies
                    On Error Resume Next
                    TaskTotalPageCount = TaskTotalPageCount + AsOutDoc.Pages.Count * ThisCopies
                    On Error Resume Next
                    PrintCompleteCount = PrintCompleteCount + AsOutDoc.Pages.Count * ThisCopies


                    GoTo FileOpendAndPrintedLabel
                End If

                Do
                    GetPrintingInfos.JobIDs = ""
                    GetPrintingInfos.SubmittedDateTimes = ""
                    GetPrinterStatusCodeInt(psPrint.PrinterName, PrintTaskCount, GetPrintingInfos.JobIDs, GetPrintingInfos.SubmittedDateTimes)
                    Sleep(1000)
                    PageGrid.Rows(RI).Cells(8).Value = "打印队列过多，暂停发送打印任务中..."
                    Application.DoEvents()
                Loop Until PrintTaskCount < 15

                PageGrid.Rows(RI).Cells(8).Value = "打印任务部署中..."
                vSkipped = True
                On Error Resume Next
                ' The finished AsTitleDoc, after filtering, reversing, colour removal and back
                ' pages, is saved as PrintPdf.pdf right before StartPrint, which gets its page
                ' count rather than the file's.
                AsTitleDoc.Save(AppPath + "/PrintPdf.pdf")

                StartPrint(psPrint.PrinterName, AsTitleDoc.Pages.Count, RI, ThisCopies, ChCollate.Checked, ChDualPage.Checked, NPrintPrice.Value)
                vSkipped = False
                PMPV.Close()
                TTotalPage = AsTitleDoc.Pages.Count

                ' Pages times copies of what was sent, so 3 pages with a bound back page become 6
                ' and count 12 at 2 copies.
                TaskTotalPageCount = TTotalPage * ThisCopies
                PrtTaskCount = PrtTaskCount + TaskTotalPageCount
                PrintCompleteCount = PrintCompleteCount + TaskTotalPageCount

' Both send paths meet here. With colour splitting, AsInsertDoc goes to the colour printer under
' the same copy rule and the colour price, and its pages times copies are added to PrtTaskCount
' and WhiteCopies but not to PrintCompleteCount.
FileOpendAndPrintedLabel:

                PMPV.Close()
                If ChWhiteBlackPrint.Checked Then

                    AsInsertDoc.Save(AppPath & "/PrintPdf.pdf")
                    If ChCustomCopies.Checked Then
                        ThisCopies = Val(PageGrid.Rows(RI).Cells(6).Value)
                        If ThisCopies = 0 Then ThisCopies = 1
                    Else
                        ThisCopies = NPrintCopies.Value
                    End If
                    psWhitePrint.Copies = ThisCopies

                    StartPrint(psWhitePrint.PrinterName, AsInsertDoc.Pages.Count, RI, ThisCopies, ChCollate.Checked, ChDualPage.Checked, NPrintPriceColor.Value)
                    On Error Resume Next
                    PrtTaskCount = PrtTaskCount + AsInsertDoc.Pages.Count * ThisCopies
                    TaskTotalPageCount = TaskTotalPageCount + AsInsertDoc.Pages.Count * ThisCopies
                    WhiteCopies = WhiteCopies + AsInsertDoc.Pages.Count * ThisCopies

                End If
                ' Disposes the document opened at the start of the pass; AsTitleDoc may by now
                ' point at a derived document, which is why the opened one is held apart.
                AsFileDoc.Dispose()

                PrtIndexCount += 1
                PrintProgressBar.Value = PrtIndexCount / PageGrid.Rows.Count * 100


                ' Both labels show the running page total after the prefix kept in their Tag.
                LSendPages.Text = LSendPages.Tag & PrtTaskCount & "页待打印"
                LPrintStatus.Text = LPrintStatus.Tag & PrtTaskCount & "页"
                TaskTotalPageCount = 0
                Application.DoEvents()
                ' Limits for a run that is not validated: a row's passes stop once PrtIndexCount
                ' reaches 5 or the pass index is 3 past SncTo1. An abort stops them whether or not
                ' the run is validated.
                If (PrtIndexCount >= 5 And IsValidated = False) Or GetPrintingInfos.Abort Then Exit For
                PrtIndexCount += 1
                Application.DoEvents()
                If GetPrintingInfos.Abort Or FileOpendIndex - SncTo1 >= 3 And IsValidated = False Then Exit For

            Next
' Target for conversion rows and for files that fail to open. The row loop ends on abort or, when
' not validated, once RI reaches 3, so a forward run covers at most rows 0 to 3.
NextDocFile:
            Application.DoEvents()

            If GetPrintingInfos.Abort Or RI >= 3 And IsValidated = False Then Exit For

        Next
        ' Returns the controls to their idle state and hides the pause, resume and delete menu
        ' items.
        SetControlsState(False)
        MenuPause.Enabled = True : MenuResume.Enabled = False
        MenuPause.Visible = False : MenuResume.Visible = False : MenuDel.Visible = False
    End Sub


End Class
