' Polls the Windows print spooler for a named printer, follows one queued job whose document name
' matches a monitored file, and reports its page progress to an optional label, grid cell,
' progress bar and cost label. It also turns the raw status code into a status text, counts queued
' jobs, and cuts PDF pages into a row-by-column grid of smaller pages. Each polling pass of
' GetPrinterMultInfosBak calls GetPrinterStatusCodeInt, which replaces the shared handle in
' GetPrintingInfos.ThisPrinterHanlde. The pass then passes that code to GetPrinterStatusMessage,
' whose text decides which message box appears. State kept between calls lives in the form's
' JobsDesc array and in GetPrintingInfos' shared fields (ThisPrintID, ThisJobDateTime,
' PrinterStatus, Abort). SplitPdfByRowCol cuts pages into horizontal strips in a temporary file
' first, then cuts that file into columns.
Imports System.Runtime.InteropServices
Imports Aspose.Pdf.Facades

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private PreZoomRatio As Single = 0.65F
    Private PreW As Integer = 380
    Private PreH As Integer = 538
    Private ProgInfos As String = ""
    Private HasExit As Boolean = False
    ''' <summary>
    ''' Holds the decoded JOB_INFO_1 entries from the latest polling pass. EnumJobs is asked for at
    ''' most 127 jobs, so indices 0 to 126 fit here, as does the index one past the last job that
    ''' the scan loop can leave behind.
    ''' </summary>
    Private JobsDesc(127) As GetPrintingInfos.JOB_INFO_1
    Private OpPause As Boolean = False
    Private OpResume As Boolean = False
    Private PrintPdfViewer As New Aspose.Pdf.Facades.PdfViewer()

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "获取打印机各种信息的API"
    ''' <summary>
    ''' 获取打印机信息
    ''' </summary>
    Private Function GetPrinterMultInfosBak(PrinterName As String, ByRef JobsInQuences As Integer, MonitorFilename As String, TotalForPrint As Integer, ByRef HasPrinted As Integer, Optional ByRef PrintLabelProg As Label = Nothing, Optional ByVal PB As ProgressBar = Nothing, Optional ByRef DataGrid As DataGridView = Nothing, Optional ByVal DGRow As Integer = 0, Optional ByVal DGCol As Integer = 6, Optional ByRef PrintSum As Long = 0, Optional ByVal PrintPrice As Integer = 50, Optional ByRef PrintSumLabel As Label = Nothing) As Integer
        ' Raw Status field from the last successful GetPrinter pass. It stays 0 when no pass
        ' succeeds, and GetPrinterStatusMessage maps 0 to the ready text.
        Dim PrinterStatusCode As Integer = 0
        Dim hPrinter As IntPtr
        Dim pPrintedNeeded As Int32
        Dim pcReturned As Int32
        Dim JobsDescAPI(127) As GetPrintingInfos.JOB_INFO_1_API
        ' SamePagesPrinted counts consecutive passes in which the tracked job's printed-page count
        ' equalled its total. It is the stop condition checked further down.
        Dim I As Integer, pPrinter As IntPtr, pInfo As Integer, SamePagesPrinted As Integer

        ''获取打印机的状态码值
        On Error Resume Next
        ' The return value and the HasPrinted and PrintSum updates happen only when the printer
        ' opens. Otherwise the function returns 0 and leaves the ByRef arguments untouched.
        If OpenPrinter(PrinterName, hPrinter, 0) Then
            Dim Rc As Integer
            Dim pcbNeededValue As Integer = 0
            ' A call with no buffer and size 0 only reports the byte count that PRINTER_INFO_2
            ' level 2 needs.
            Dim GetPrinterResult As Boolean = GetPrinter(hPrinter, 2, 0, 0, pcbNeededValue)
            If pcbNeededValue > 0 Then
                ''申请此指针所指向的内存区块内存空间
                Do
                    ' Each pass frees and reallocates the buffer. Because pcbNeededValue is passed
                    ' both as the buffer size and as the needed-size output, a larger requirement
                    ' reported by a failed call is used for the next pass's allocation.
                    If pPrinter <> IntPtr.Zero Then Marshal.FreeHGlobal(pPrinter)
                    pPrinter = Marshal.AllocHGlobal(pcbNeededValue)
                    GetPrinterResult = GetPrinter(hPrinter, 2, pPrinter, pcbNeededValue, pcbNeededValue) '获取当前打印机的Printer Info 2信息结构
                    If GetPrinterResult Then
                        On Error Resume Next
                        ' Same two-step sizing for the level-1 job list: the first call measures
                        ' it, and the second fills pJobs with up to 127 jobs starting at job 0.
                        Dim EnumJobsValue As Int32 = EnumJobs(hPrinter, 0, 127, 1, pInfo, 0, pPrintedNeeded, pcReturned)
                        Dim pJobs As IntPtr = IntPtr.Zero
                        ' With an empty queue pPrintedNeeded stays 0, pJobs stays zero and
                        ' pcReturned is 0, so the scan below does nothing.
                        If pPrintedNeeded > 0 Then
                            pJobs = Marshal.AllocHGlobal(pPrintedNeeded)
                            EnumJobsValue = EnumJobs(hPrinter, 0, 127, 1, pJobs, pPrintedNeeded, pPrintedNeeded, pcReturned)
                        End If
                        JobsInQuences = pcReturned
                        GetPrintingInfos.CopyJobs(pJobs, pcReturned, JobsDescAPI)

                        ''转译作业队列作业的原生信息
                        For I = 0 To pcReturned - 1
                            JobsDesc(I).pStatus = GetPrintingInfos.LPSTRtoSTRING(JobsDescAPI(I).pStatus)
                            JobsDesc(I).Status = JobsDescAPI(I).Status
                            JobsDesc(I).JobId = JobsDescAPI(I).JobId
                            JobsDesc(I).TotalPages = JobsDescAPI(I).TotalPages
                            JobsDesc(I).PagesPrinted = JobsDescAPI(I).PagesPrinted
                            ' A spooler count of 0 printed pages is replaced by the job's total.
                            ' For example, TotalPages 3 with PagesPrinted 0 is stored as 3.
                            If JobsDesc(I).PagesPrinted = 0 Then JobsDesc(I).PagesPrinted = JobsDesc(I).TotalPages
                            JobsDesc(I).Submitted = JobsDescAPI(I).Submitted
                            JobsDesc(I).pDocument = GetPrintingInfos.LPSTRtoSTRING(JobsDescAPI(I).pDocument)
                            If JobsDesc(I).pDocument = MonitorFilename Then
                                ' Builds the submission time as year-month-day
                                ' hour:minute:second.milliseconds without zero padding. The result
                                ' serves as a key, together with the job ID.
                                GetPrintingInfos.SubmitForPrintDate = JobsDesc(I).Submitted.wYear & "-" & JobsDesc(I).Submitted.wMonth & "-" & JobsDesc(I).Submitted.wDay & " " & JobsDesc(I).Submitted.wHour & ":" & JobsDesc(I).Submitted.wMinute & ":" & JobsDesc(I).Submitted.wSecond & "." & JobsDesc(I).Submitted.wMilliseconds
                                ' And binds tighter than Or. The job is therefore taken when
                                ' neither its ID nor its time appears in the saved lists, or when
                                ' it is exactly the ID and time already being tracked. Lists are
                                ' matched with surrounding spaces, so ID 12 does not match an
                                ' entry of 112.
                                If Not GetPrintingInfos.PrintIDsForSaveDocument.Contains(" " & JobsDesc(I).JobId & " ") And Not GetPrintingInfos.SubmittedDateTimes.Contains(" " & GetPrintingInfos.SubmitForPrintDate & " ") Or (GetPrintingInfos.ThisPrintID = JobsDesc(I).JobId And GetPrintingInfos.ThisJobDateTime = GetPrintingInfos.SubmitForPrintDate) Then
                                    ' Recording the ID and time makes the next pass pick the same
                                    ' job through the Or branch, even after its ID has been saved.
                                    GetPrintingInfos.ThisPrintID = JobsDesc(I).JobId : GetPrintingInfos.ThisJobDateTime = GetPrintingInfos.SubmitForPrintDate
                                    Exit For
                                End If
                            End If
                        Next

                        If pJobs <> IntPtr.Zero Then Marshal.FreeHGlobal(pJobs)

                        ''检测当前打印机的信息提示
                        Rc = GetPrinterStatusCodeInt(PrinterName)
                        GetPrintingInfos.PrinterStatus = GetPrinterStatusMessage(Rc, PrinterName)
                        Select Case GetPrintingInfos.PrinterStatus
                            Case "就绪"
                            Case "忙"
                            Case "门开"
                                MsgBox("打印机机舱被开启，其合闭上打印机机舱！", MsgBoxStyle.Critical, "消息")
                            Case "错误"
                                MsgBox("打印机故障，即检查排查以恢复！", MsgBoxStyle.Critical, "消息")
                            Case "初始化"
                            Case "打印中"
                            Case "须手工送纸"
                                MsgBox("请人工双面打印时人工送纸打印反面！", MsgBoxStyle.Information, "消息")
                            Case "无墨粉"
                                MsgBox("请先安装墨盒！", MsgBoxStyle.Critical, "消息")
                            Case "打印机不存在"
                            Case "脱机"
                            Case "内存益处"
                            Case "纸盒满"
                                MsgBox("纸盒已打印满，请取走已打印的资料！", MsgBoxStyle.Critical, "消息")
                            Case "当前页无法打印"
                            Case "卡纸"
                                MsgBox("卡纸了，请取走卡纸后再继续！", MsgBoxStyle.Critical, "消息")
                            Case "缺纸"
                                MsgBox("打印纸用尽，请补充打印纸后再继续！", MsgBoxStyle.Critical, "消息")
                            Case "打印纸问题"
                            Case "暂停"
                            Case "正在删除"
                            Case "正在打印中..."
                            Case "正在处理中..."
                            Case "墨粉不足"
                            Case "须用户干预"
                                MsgBox("请按打印机报告的要求处理后再行恢复打印！", MsgBoxStyle.Information, "消息")
                            Case "等待中..."
                            Case "预热中..."
                            Case "未知状态"
                        End Select

                        ''检测作业内纸张是否被打印及是否所有纸张均已被输出到打印机耗材
                        ' I is pcReturned when no queued job matched, and that slot holds no job.
                        If I < pcReturned Then
                        ' Compares the stored count, in which 0 has already become the total, with
                        ' the spooler total. Equal counts on six consecutive passes, each adding a
                        ' 500 ms wait, end the polling.
                        If JobsDesc(I).PagesPrinted = JobsDescAPI(I).TotalPages Then
                            SamePagesPrinted += 1
                            System.Threading.Thread.Sleep(500)
                            If SamePagesPrinted > 5 Then
                                Exit Do
                            End If
                        Else
                            ' Progress moved, so the stable-pass counter restarts and the raw
                            ' spooler count replaces the stored one.
                            SamePagesPrinted = 0
                            JobsDesc(I).PagesPrinted = JobsDescAPI(I).PagesPrinted
                        End If
                        If JobsDesc(I).PagesPrinted = 0 Then JobsDesc(I).PagesPrinted = JobsDescAPI(I).TotalPages
                        ' Shows PagesPrinted + 1 as the page now printing. With 2 of 10 printed,
                        ' the label reads 3/10.
                        If PrintLabelProg IsNot Nothing Then PrintLabelProg.Text = "正在打印中..." & JobsDesc(I).PagesPrinted + 1 & "/" & TotalForPrint
                        If DataGrid IsNot Nothing Then DataGrid.Rows(DGRow).Cells(DGCol).Value = "正在打印中..." & JobsDesc(I).PagesPrinted + 1 & "/" & TotalForPrint
                        ' With 2 of 10 printed, (2 + 1) / 10 * 100 gives 30. The Double result is
                        ' rounded when assigned to the Integer Value.
                        If PB IsNot Nothing Then PB.Value = (JobsDesc(I).PagesPrinted + 1) / TotalForPrint * 100
                        ' PrintPrice is added per page and the sum is divided by 100 for display.
                        ' With PrintSum 0, 3 pages at 50 give 150 / 100 = 1.5, shown to two
                        ' decimals.
                        If PrintSumLabel IsNot Nothing Then PrintSumLabel.Text = "共" & Math.Round(((PrintSum + (JobsDesc(I).PagesPrinted + 1) * PrintPrice) / 100), 2) & "元"
                        End If

                        Dim Printer_Info_2_fromFunction As New PRINTER_INFO_2
                        ' Reads the PRINTER_INFO_2 structure that the GetPrinter call at the top
                        ' of this pass wrote into pPrinter.
                        Printer_Info_2_fromFunction = Marshal.PtrToStructure(pPrinter, GetType(PRINTER_INFO_2))
                        PrinterStatusCode = Convert.ToInt32(Printer_Info_2_fromFunction.Status)
                    End If
                    ' The one-second wait and DoEvents keep the form responsive between passes.
                    ' Setting GetPrintingInfos.Abort from the UI ends the loop.
                    System.Threading.Thread.Sleep(1000)
                    On Error Resume Next
                    ' The loop also ends when the spooler total reaches one less than the expected
                    ' page count. For example, with TotalForPrint 10 it stops once the total is 9
                    ' or more.
                    If JobsDescAPI(I).TotalPages >= TotalForPrint - 1 Then Exit Do
                    Application.DoEvents()
                Loop While Not GetPrintingInfos.Abort
                If pInfo Then
                    HeapFree(GetProcessHeap, 0, pInfo)
                End If
                ' Memory from AllocHGlobal is released with FreeHGlobal. The EnumJobs buffer is
                ' released after each pass.
                Marshal.FreeHGlobal(pPrinter)
            End If
            ' Returns the status code from the last successful pass, not from the separate
            ' GetPrinterStatusCodeInt call.
            GetPrinterMultInfosBak = PrinterStatusCode
            ' HasPrinted accumulates across calls, adding the job's spooler total plus one.
            HasPrinted += JobsDescAPI(I).TotalPages + 1
            ' PrintSum grows only when a cost label is supplied, so the next call's label shows a
            ' running total that includes earlier jobs.
            If PrintSumLabel IsNot Nothing Then PrintSum += (JobsDesc(I).PagesPrinted + 1) * PrintPrice
            ClosePrinter(hPrinter)
        End If
    End Function

#End Region


#Region "检测打印机是否正常可用"
    ''' <summary>
    ''' 1-GetPrinterInfo 获取兼容AS特急物质否的作业信息，状态码信息等均在里面
    ''' </summary>
    Public Function GetPrinterStatusCodeInt(PrinterName As String, Optional ByRef JobsInPrint As Integer = 0, Optional ByRef JobIDs As String = "", Optional ByRef SubmittedDateTimes As String = "") As Integer
        ' Both strings are cleared on entry and nothing in this function fills them again.
        JobIDs = "" : SubmittedDateTimes = ""
        Dim PrinterHandle As IntPtr, pStatus As IntPtr, iStatus As Integer = 0
        Dim pInfo As Integer, pPinfoNeeded As Int32, pPinfoReturned As Int32
        Dim ptrEnumJobsSuccess As Boolean
        Dim JobsDescAPI(127) As GetPrintingInfos.JOB_INFO_1_API
        On Error Resume Next
        ' When the printer fails to open, the result stays 0, which GetPrinterStatusMessage
        ' reports as ready.
        If OpenPrinter(PrinterName, PrinterHandle, 0) Then
            ' The handle stays open in ThisPrinterHanlde for pause, resume and purge; the one it
            ' replaces is closed.
            If GetPrintingInfos.ThisPrinterHanlde <> IntPtr.Zero Then ClosePrinter(GetPrintingInfos.ThisPrinterHanlde)
            GetPrintingInfos.ThisPrinterHanlde = PrinterHandle
            Dim pcbNeededValue As Integer = 0
            ' The first GetPrinter call only measures the PRINTER_INFO_2 buffer. The second call
            ' fills pStatus.
            Dim GetPrinterResult As Boolean = GetPrinter(PrinterHandle, 2, 0, 0, pcbNeededValue)
            If pcbNeededValue > 0 Then
                pStatus = Marshal.AllocHGlobal(pcbNeededValue)
                ptrEnumJobsSuccess = GetPrinter(PrinterHandle, 2, pStatus, pcbNeededValue, pcbNeededValue)
                If ptrEnumJobsSuccess Then
                    On Error Resume Next
                    ' JobsInPrint is taken from this sizing call, which is given no job buffer.
                    Dim EnumJobsValue As Int32 = EnumJobs(PrinterHandle, 0, 127, 1, pInfo, 0, pPinfoNeeded, pPinfoReturned)
                    JobsInPrint = pPinfoReturned
                    Dim Printer_Info_2_fromFunction As New PRINTER_INFO_2
                    Printer_Info_2_fromFunction = Marshal.PtrToStructure(pStatus, GetType(PRINTER_INFO_2))
                    ' Status is a bit mask returned unchanged. A code with two bits set therefore
                    ' matches no single case in GetPrinterStatusMessage and falls to the unknown
                    ' text.
                    iStatus = Convert.ToInt32(Printer_Info_2_fromFunction.Status)
                    If pInfo <> 0 Then HeapFree(GetProcessHeap, 0, pInfo)
                End If
                Marshal.FreeHGlobal(pStatus)
            End If
            GetPrinterStatusCodeInt = iStatus
        Else

        End If
    End Function

    ''' <summary>
    '''检测打印机状态是否及其能否可用
    ''' </summary>
    Public Function CheckPrinterIsEnabled(PrinterName As String, Optional StatusCode As Integer = -1) As Boolean
        ' -1 means "query the printer now". A code the caller already has avoids opening the
        ' printer a second time.
        If StatusCode = -1 Then StatusCode = GetPrinterStatusCodeInt(PrinterName)
        CheckPrinterIsEnabled = False
        ' An empty queue counts as usable whatever the status. With jobs queued, only page-punt,
        ' printing or processing count as usable, so an idle code 0 with jobs waiting returns
        ' False.
        If GetPrinterTaskNumber(PrinterName) = 0 Then Return True
        If StatusCode = GetPrintingInfos.PRINTER_STATUS_PAGE_PUNT Or StatusCode = GetPrintingInfos.PRINTER_STATUS_PRINTING Or StatusCode = GetPrintingInfos.PRINTER_STATUS_PROCESSING Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' 2-通过指定值或当前值确定打印机可用状态
    ''' </summary>
    Public Function GetPrinterStatusMessage(Optional intStatusCodeValue As Integer = -1, Optional PrinterName As String = "") As String
        ' PrinterName is used only when no code is passed.
        If intStatusCodeValue = -1 Then intStatusCodeValue = GetPrinterStatusCodeInt(PrinterName)
        ' Cases compare the whole code for equality, so each one matches a single status bit on
        ' its own.
        Select Case intStatusCodeValue
            Case 0
                '准备就绪 - The printer is idle or waiting.
                GetPrinterStatusMessage = "就绪"
            Case GetPrintingInfos.PRINTER_STATUS_BUSY
                '忙碌 - The device is busy.
                GetPrinterStatusMessage = "忙"
            Case GetPrintingInfos.PRINTER_STATUS_DOOR_OPEN
                '打开机门 - The printer door is open.
                GetPrinterStatusMessage = "门开"
            Case GetPrintingInfos.PRINTER_STATUS_ERROR
                '故障或错误 - The printer is in an error state.
                GetPrinterStatusMessage = "错误"
            Case GetPrintingInfos.PRINTER_STATUS_INITIALIZING
                '初始化 - The device is being initialized.
                GetPrinterStatusMessage = "初始化"
            Case GetPrintingInfos.PRINTER_STATUS_IO_ACTIVE
                '打印中 - The printer is printing.
                GetPrinterStatusMessage = "打印中"
            Case GetPrintingInfos.PRINTER_STATUS_MANUAL_FEED
                '需人工双面打印时人工送纸打印反面 - The printer is manually fed.
                GetPrinterStatusMessage = "须手工送纸"
            Case GetPrintingInfos.PRINTER_STATUS_NO_TONER
                '无墨粉 - The printer is out of toner.
                GetPrinterStatusMessage = "无墨粉"
            Case GetPrintingInfos.PRINTER_STATUS_NOT_AVAILABLE
                '打印机不存在 - The specified printer does not exist.
                GetPrinterStatusMessage = "打印机不存在"
            Case GetPrintingInfos.PRINTER_STATUS_OFFLINE
                '脱机 - The device is offline. The printer is in offline mode. That is, it is not ready to accept any print jobs.
                GetPrinterStatusMessage = "脱机"
            Case GetPrintingInfos.PRINTER_STATUS_OUT_OF_MEMORY
                '内存用尽 - The printer's memory has been exhausted. The printer ran out of memory before the current print job was spooled.
                GetPrinterStatusMessage = "内存益处"
            Case GetPrintingInfos.PRINTER_STATUS_OUTPUT_BIN_FULL
                '纸盒满 - The printer's output cartridge is full of printed pages.
                GetPrinterStatusMessage = "纸盒满"
            Case GetPrintingInfos.PRINTER_STATUS_PAGE_PUNT
                '无法打印当前页 - The printer cannot print the current page.
                GetPrinterStatusMessage = "当前页无法打印"
            Case GetPrintingInfos.PRINTER_STATUS_PAPER_JAM
                '卡纸 - The paper is jammed in the printer.
                GetPrinterStatusMessage = "卡纸"
            Case GetPrintingInfos.PRINTER_STATUS_PAPER_OUT
                '缺纸 - The printer is out of paper and cannot process a print job.
                GetPrinterStatusMessage = "缺纸"
            Case GetPrintingInfos.PRINTER_STATUS_PAPER_PROBLEM
                '打印纸问题 - There is a problem with the printer paper. It may be stuck, missing, incorrect size, or too small.
                GetPrinterStatusMessage = "打印纸问题"
            Case GetPrintingInfos.PRINTER_STATUS_PAUSED
                '用户指示暂停打印作业 - A user has paused a print job that is currently queued.
                '设备暂停 - The device is paused. The device will not process any print jobs until it is resumed. The printer may be paused from the printer or from the operating system.
                GetPrinterStatusMessage = "暂停"
            Case GetPrintingInfos.PRINTER_STATUS_PENDING_DELETION
                '正在删除 - A print job that has been deleted and restarted is currently being deleted.
                GetPrinterStatusMessage = "正在删除"
            Case GetPrintingInfos.PRINTER_STATUS_PRINTING
                '打印中 - The printer is currently processing a print job.
                GetPrinterStatusMessage = "正在打印中..."
            Case GetPrintingInfos.PRINTER_STATUS_PROCESSING
                '正在处理 - The printer is manipulating print data.
                GetPrinterStatusMessage = "正在处理中..."
            Case GetPrintingInfos.PRINTER_STATUS_USER_INTERVENTION
                '需要用户干预 - The printer requires a user to take action to clear/solve the problem with the print device.
                GetPrinterStatusMessage = "须用户干预"
            Case 536870912
                '等待中（资源资料消耗完毕） - The print spooler is waiting. A print job is in the spool, but has not started the print process.
                GetPrinterStatusMessage = "等待中..."
            Case GetPrintingInfos.PRINTER_STATUS_WARMING_UP
                '预热中 - The printer is warming up.
                GetPrinterStatusMessage = "预热中..."
            Case Else
                GetPrinterStatusMessage = "未知状态"
        End Select
    End Function

    ''' <summary>
    '''获取打印机任务数
    ''' </summary>
    Public Function GetPrinterTaskNumber(PrinterName As String) As Integer
        ' The handle here is opened and closed locally and never touches the shared
        ' GetPrintingInfos.ThisPrinterHanlde.
        Dim PrinterHandle As IntPtr, JobStart As Int32 = 0, JobNumber As Int32 = 127, pcbNeed As Int32, pcRetu As Int32 = -1
        On Error Resume Next
        OpenPrinter(PrinterName, PrinterHandle, 0)
        On Error Resume Next
        ' The first call measures the job list. The second call enumerates into a buffer of that
        ' size only to obtain the count, and the buffer is freed at once.
        EnumJobs(PrinterHandle, JobStart, JobNumber, 1, 0, 0, pcbNeed, pcRetu)
        Dim ptr As IntPtr = Marshal.AllocHGlobal(pcbNeed)
        On Error Resume Next
        EnumJobs(PrinterHandle, JobStart, JobNumber, 1, ptr, pcbNeed, pcbNeed, pcRetu)
        Marshal.FreeHGlobal(ptr)
        ClosePrinter(PrinterHandle)
        Return pcRetu
    End Function

#End Region


    ''' <summary>
    ''' Splits every page into Row horizontal strips and then splits each strip into Col columns,
    ''' writing Row × Col pages per source page. Progress text goes to column 8 of the FileIndex row
    ''' in PageGrid.
    ''' </summary>
    Private Function SplitPdfByRowCol(InputPdf As String, OutputPdf As String, FileIndex As Integer, Optional Row As Short = 2, Optional Col As Short = 2) As Boolean
        ' The strip height comes from page 1 and is used for every page. For example, a page 800
        ' high with Row 2 gives h = 400.
        Dim d As New Aspose.Pdf.Document(InputPdf) : d.Decrypt() : Dim r As Integer = Row, h As Double = d.Pages(1).Rect.Height / r, NewPDf As New Aspose.Pdf.Document
        Dim RowI As Integer, ColI As Integer, ii As Integer
        For Each p As Aspose.Pdf.Page In d.Pages
            RowI += 1
            ' y runs from Row - 1 down to 0, so the top strip comes first. With h 400, the windows
            ' are 400–800 and then 0–400.
            For y As Short = r - 1 To 0 Step -1
                ColI += 1
                ' If adding a page fails, the remaining strips of that source page are skipped.
                On Error Resume Next : Dim NewP As Aspose.Pdf.Page = NewPDf.Pages.Add() : If Err.Number Then Exit For
                ' The CropBox is only a window. Every new page gets all the source page's
                ' operators, and only the cropped band is visible.
                NewP.PageInfo.Height = h : NewP.PageInfo.Width = p.Rect.Width : Dim Y0 As Double = y * h : NewP.CropBox = New Aspose.Pdf.Rectangle(p.Rect.LLX, Y0, p.Rect.URX, Y0 + h, True)
                For Each CC As Aspose.Pdf.Operator In p.Contents : NewP.Contents.Add(CC) : Next
                ' ColI is never reset, so the count shown keeps rising across source pages.
                PageGrid.Rows(FileIndex).Cells(8).Value = "正在Pdf页面分割第" & FileIndex & "页之" & ColI & "/" & r & "行" : Application.DoEvents()
            Next
        Next : NewPDf.Save(通用.AppPath & "/Tmp.pdf") : NewPDf.Dispose() : NewPDf = Nothing : d.Dispose() : d = Nothing : Dim pf As New PdfFileEditor(), Tmp As New Aspose.Pdf.Document(通用.AppPath & "/Tmp.pdf") : r = Col : Dim w As Double = Tmp.Pages(1).Rect.Width / r : NewPDf = New Aspose.Pdf.Document
        Dim rr As Integer = Tmp.Pages.Count
        For I As Integer = 1 To rr
            Dim pp As Aspose.Pdf.Page = Tmp.Pages(I)
            ' x runs from left to right. A width of 600 with Col 2 gives windows 0–300 and
            ' 300–600, so a 2 × 2 split yields top-left, top-right, bottom-left, bottom-right.
            For x As Short = 0 To r - 1
                ii += 1
                On Error Resume Next : Dim NewP As Aspose.Pdf.Page = NewPDf.Pages.Add() : If Err.Number Then Exit For
                ' Page height reuses the strip height h from the row stage, while the crop spans
                ' each strip's full height.
                NewP.PageInfo.Height = h : NewP.PageInfo.Width = pp.Rect.Width : Dim X0 As Double = x * w : NewP.CropBox = New Aspose.Pdf.Rectangle(X0, pp.Rect.LLY, X0 + w, pp.Rect.URY, True)
                For Each CC As Aspose.Pdf.Operator In pp.Contents : NewP.Contents.Add(CC) : Next
                ' ii is never reset, so the count shown keeps rising across strips.
                PageGrid.Rows(FileIndex).Cells(8).Value = "正在Pdf页面分割第" & I & "页之" & ii & "/" & r & "列" : Application.DoEvents()
            Next
        Next
        Do
            ' Error 61 is disk full. The save retries until it succeeds, Abort is set, or the user
            ' answers Cancel, which stops the retries.
            On Error Resume Next : NewPDf.Save(OutputPdf) : If Err.Number = 61 Then ResultCode = MsgBox(OutputPdf.Substring(0, 1) & "盘空间不足，请释放磁盘空间之后重试保存！", MsgBoxStyle.Exclamation + MsgBoxStyle.OkCancel + MsgBoxStyle.YesNo, "消息") : If ResultCode = vbCancel Then Exit Do
        Loop While Err.Number = 61 And Not GetPrintingInfos.Abort
        ' The On Error statement at the start of each retry clears Err, so the result reflects
        ' only the last save attempt.
        SplitPdfByRowCol = (Err.Number = 0)
        NewPDf.Dispose() : Tmp.Dispose()
    End Function


End Class
