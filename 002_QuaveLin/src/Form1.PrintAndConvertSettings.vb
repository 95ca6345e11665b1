' Prints a PDF through an external helper process and tracks its progress, and keeps the PDF
' conversion options on the form consistent. StartPrint launches the helper with tab-separated
' arguments, then loops until the helper exits. Each pass reads a page count from the registry,
' updates the status labels and grid row, and checks the printer's state. When the job ends it
' adds the printed pages and the charge to the running totals. PrinterStatusInt reads a printer's
' WMI status code, and GetPrinterStatus turns that code into text.
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.IO

Imports System.Management
Imports System.Security
Imports System.Threading
Imports System.IO.Compression
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports Aspose.Pdf
Imports Aspose.Pdf.Facades
Imports Aspose.Words
Imports Aspose.Words.Drawing
Imports Aspose.Imaging
Imports System.Runtime.InteropServices.Marshal
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "打印相关"

#Region "多线程打印"
    ''' <summary>
    '''  多线程打印
    ''' </summary>
    Private Function StartPrint(ByVal PrinterName As String, ByVal TotalPages As Integer, ByVal DGIndex As Integer, Optional ByVal Copies As Integer = 1, Optional ByVal Collate As Integer = 1, Optional ByVal Duplex As Integer = 0, Optional ByVal PrintPrice As Decimal = 50) As String
        Dim CmdLine As String
        Dim oProcess As New Process
        Dim Refused As Boolean = False
        ' Arguments are the app path, the PDF path, printer, copies, collate, duplex and total
        ' pages, separated by tabs. For example, 2 copies, collate 1, duplex 0 and 10 pages end
        ' with "2\t1\t0\t10".
        CmdLine = AppPath & vbTab & AppPath & "/" & "PrintPdf.pdf" & vbTab & PrinterName & vbTab & Copies & vbTab & Collate & vbTab & Duplex & vbTab & TotalPages
        ' A missing .exe is made by copying the .dll of the same base name. Once On Error Resume
        ' Next runs, later errors in this function are ignored.
        If Dir(AppPath & "/YCBackPrintController.exe") = "" Then On Error Resume Next : FileCopy(AppPath & "/YCBackPrintController.dll", AppPath & "/YCBackPrintController.exe")
        If Dir(AppPath & "/YCBackPrint.exe") = "" Then On Error Resume Next : FileCopy(AppPath & "/YCBackPrint.dll", AppPath & "/YCBackPrint.exe")
        With oProcess
            .StartInfo.FileName = AppPath & "/YCBackPrintController.exe"
            .StartInfo.Arguments = CmdLine
            .StartInfo.CreateNoWindow = True
            .StartInfo.UseShellExecute = False
            .StartInfo.RedirectStandardOutput = True
            .StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            .StartInfo.WorkingDirectory = AppPath
            .Start()
        End With
        ' Blocks the UI thread for five seconds before polling starts.
        Threading.Thread.Sleep(5000)
        Dim PrintingPage As Integer
        Do
            ' Progress is polled from the registry key TordeLinTools\Default\Printing, which
            ' defaults to 0. The prefix is stripped and Val reads the leading number, e.g.
            ' "正在打印...12" gives 12.
            Dim WindowStatus As String = Replace(GetSetting("TordeLinTools", "Default", "Printing", 0), "正在打印...", "")
            PrintingPage = CInt(Val(WindowStatus))
            ' The label multiplies by copies, so page 12 with 3 copies shows 36.
            Me.LPrintStatus.Text = "已打印" & (PrintingPage * Copies) & "页"

            PageGrid.Rows(DGIndex).Cells(8).Value = "正在打印中第" & PrintingPage & "/" & TotalPages
            If ChRecordSum.Checked Then
                ' The shown total is the stored sum plus this job's share. For example, PrintSum
                ' 5, page 12, price 50 and 2 copies give 5 + 12*50*2/100 = 17.
                Me.LPrintPay.Text = "共" & Math.Round(PrintSum + (PrintingPage * PrintPrice * Copies / 100), 2) & "元"
            End If
            Dim Printinger As String = PrinterName
            ' Only some status texts open a message box. Each box stops the polling loop until it
            ' is dismissed, and every other state is passed over.
            Dim PrintinterStrArr As Integer = GetPrinterStatusCodeInt(Printinger, 0, "", "")
            Dim PrinterStatusStr As String = GetPrinterStatusMessage(PrintinterStrArr, PrinterName)
            Select Case PrinterStatusStr '打印机状态码
                Case "就绪"
                Case "忙"
                Case "门开"
                    MsgBox("打印机机舱被开启，其合闭上打印机机舱！", vbCritical, "消息")
                Case "错误"
                    ' Answering Yes silences this prompt for the rest of this job only, because
                    ' Refused is local to the call.
                    If Refused = False Then ResultCode = MsgBox("打印机故障，即检查排查以恢复！" & vbCrLf & "本消息不再提示？", vbCritical + vbYesNo, "消息") : If ResultCode = vbYes Then Refused = True
                Case "初始化"
                Case "打印中"
                Case "须手工送纸"
                    MsgBox("请人工双面打印时人工送纸打印反面！", vbInformation, "消息")
                Case "无墨粉"
                    MsgBox("请先安装墨盒！", vbCritical, "消息")
                Case "打印机不存在"
                Case "脱机"
                Case "内存益处"
                Case "纸盒满"
                    MsgBox("纸盒已打印满，请取走已打印的资料！", vbCritical, "消息")
                Case "当前页无法打印"
                Case "卡纸"
                    MsgBox("卡纸了，请取走卡纸后再继续！", vbCritical, "消息")
                Case "缺纸"
                    MsgBox("打印纸用尽，请补充打印纸后再继续！", vbCritical, "消息")
                Case "打印纸问题"
                Case "暂停"
                Case "正在删除"
                Case "正在打印中..."
                Case "正在处理中..."
                Case "墨粉不足"
                Case "须用户干预"
                    MsgBox("请按打印机报告的要求处理后再行恢复打印！", vbInformation, "消息")
                Case "等待中..."
                Case "预热中..."
                Case "未知状态"
                Case Else
            End Select
            ' Keeps the form responsive. The loop has no delay, so it polls again as soon as each
            ' pass ends.
            Application.DoEvents()
        Loop Until oProcess.HasExited = True      '无限等待打印完才继续执行下一步操作
        ' The last polled page count is treated as final. It is multiplied by copies before it is
        ' added to TotalPrinted and, when recording is on, to PrintSum.
        PrintingPage = PrintingPage * Copies
        TotalPrinted = TotalPrinted + PrintingPage
        If ChRecordSum.Checked Then PrintSum = PrintSum + (PrintingPage * PrintPrice / 100)
    End Function

    Private Sub MyPrint()
        ' Errors are ignored, so Close still runs if printing fails. The ThrPgs and ThrPrs fields
        ' must be set before this runs.
        On Error Resume Next
        PrintPdfViewer.PrintDocumentWithSettings(ThrPgs, ThrPrs)

        PrintPdfViewer.Close()
    End Sub

#End Region

    Private Function GetPrinterStatus(ByVal printerName As String, Optional ByVal Arr As Integer = -1) As String
        ' The default -1 makes the method query WMI; any other value is used as given. For
        ' example, 3 gives 就绪, 4 or 7 gives 正在打印, and any unlisted code, including 0, gives 错误.
        If Arr = -1 Then Arr = PrinterStatusInt(printerName)
        Dim PrinterStatus As String = ""
        Select Case Arr
            Case 1, 2
                PrinterStatus = "未知"
            Case 3
                PrinterStatus = "就绪"
            Case 4, 7
                PrinterStatus = "正在打印"
            Case 5
                PrinterStatus = "警告"
            Case 6
                PrinterStatus = "暂停"
            Case 8
                PrinterStatus = "脱机"
            Case Else
                PrinterStatus = "错误"
        End Select
        Return PrinterStatus
    End Function

    Private Function GetPrintJobsList(ByVal PrinterName As String) As Integer

    End Function

    Private Function PrinterStatusInt(ByVal printerName As String) As Integer
        Dim Result As Integer = -1
        ' Backslashes and single quotes are escaped for the WMI object path. For example, \\srv\P1
        ' becomes \\\\srv\\P1.
        Dim path As String = "win32_printer.DeviceId='" + Replace(Replace(printerName, "\", "\\"), "'", "\'") + "'"
        Dim getPrinter As New ManagementObject(path)
        ' Get loads the object's properties, and PrinterStatus is then read from them and
        ' converted to an Int32.
        getPrinter.Get()
        Result = Convert.ToInt32(getPrinter.Properties("PrinterStatus").Value)
        Return Result
    End Function

#End Region


    Private Sub OptPdfWord_CheckedChanged(sender As Object, e As EventArgs) Handles OptPdfWord.CheckedChanged
        ' Choosing this option clears and disables Word-to-PDF.
        ChWordToPdf.Checked = False
        ChWordToPdf.Enabled = False
    End Sub

    Private Sub ChWordToPdf_CheckedChanged(sender As Object, e As EventArgs) Handles ChWordToPdf.CheckedChanged
        If ChWordToPdf.Checked Then
            ' Word-to-PDF forces the first printer entry and locks the list. Unchecking unlocks
            ' the list and restores the run caption.
            CmbPrinters.SelectedIndex = 0
            CmbPrinters.Enabled = False
            Me.MenuOpRun.Text = "Word转Pdf"
        Else
            CmbPrinters.Enabled = True
            Me.MenuOpRun.Text = "执行"
        End If
    End Sub

    Private Sub CmbPdfConvertTo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbPdfConvertTo.SelectedIndexChanged
        ' Each change of target resets the play time to 12 and unchecks the three options. Those
        ' controls are enabled only at index 5.
        NPdfPlayTime.Value = 12
        NPdfPlayTime.Enabled = (CmbPdfConvertTo.SelectedIndex = 5)
        ChSizeNotSame.Checked = False
        ChSizeNotSame.Enabled = (CmbPdfConvertTo.SelectedIndex = 5)
        ChLogo.Checked = False
        ChLogo.Enabled = (CmbPdfConvertTo.SelectedIndex = 5)
        ChTextLogo.Checked = False
        ChTextLogo.Enabled = (CmbPdfConvertTo.SelectedIndex = 5)
        ' Switching targets empties the file grid and the watermark preview tag. The count label
        ' is reset to its Tag text followed by 0.
        PageGrid.Rows.Clear()
        CmdWaterPre.Tag = ""
        LFilesList.Text = LFilesList.Tag & 0
        GrpImgPdf.Visible = (CmbPdfConvertTo.SelectedIndex = 8)
        ' Indices 0 to 5 restore the menu captions kept in each item's Tag. Indices 6 to 9 switch
        ' them to Word, text, image or multi-page Tiff files.
        Select Case CmbPdfConvertTo.SelectedIndex
            Case 0, 1, 2, 3, 4, 5
                MenuSubAddFiles.Text = MenuSubAddFiles.Tag
                MenuSubReadFiles.Text = MenuSubReadFiles.Tag
            Case 6
                MenuSubAddFiles.Text = "添加Word文档入列表(&A)..."
                MenuSubReadFiles.Text = "加载Word文档入列表(&R)..."
            Case 7
                MenuSubAddFiles.Text = "添加文本文件入列表(&A)..."
                MenuSubReadFiles.Text = "加载文本文件入列表(&R)..."
            Case 8
                MenuSubAddFiles.Text = "添加图片文件入列表(&A)..."
                MenuSubReadFiles.Text = "加载图片文件入列表(&R)..."
            Case 9
                MenuSubAddFiles.Text = "添加多页Tiff图片文件入列表(&A)..."
                MenuSubReadFiles.Text = "加载多页Tiff图片文件入列表(&R)..."
        End Select
    End Sub


End Class
