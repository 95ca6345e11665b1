' Reads a printer's job queue through the Windows spooler and follows one named print job until it
' finishes. PrinterQueueItems and GetPrinterMultInfos both open the printer and call EnumJobs
' twice: first for the byte count, then into a process-heap buffer that CopyJobs turns into
' JOB_INFO_1_API records. PrinterQueueItems records the jobs already queued as a space-delimited
' ID list in PrintIDsForSaveDocument. GetPrinterMultInfos then polls in a loop for a job with the
' watched document name that is not in that list. On each pass it updates optional label, progress
' bar, grid cell and price controls, and shows message boxes for printer states that need the
' user. Module fields carry state between the two calls and to the rest of the program, so
' PrinterQueueItems is expected to run before a job is watched.
Imports System.Runtime.InteropServices
Imports System.Threading

Module GetPrintingInfos
#Region "Windows API Functions"
    'Error Codes
    Public Const SE_ERR_SHARE As Integer = 26
    Public Const SE_ERR_ASSOCINCOMPLETE As Integer = 27
    Public Const SE_ERR_DDETIMEOUT As Integer = 28
    Public Const SE_ERR_DDEFAIL As Integer = 29
    Public Const SE_ERR_DDEBUSY As Integer = 30
    Public Const SE_ERR_NOASSOC As Integer = 31

    Public Const PRINTER_CONTROL_PAUSE As Integer = 1
    Public Const PRINTER_CONTROL_RESUME As Integer = 2
    Public Const PRINTER_CONTROL_PURGE As Integer = 3

    ''' <summary>
    ''' Single-bit flags, so several states can be set at once and are tested with And;
    ''' PRINTER_STATUS_OFFLINE (&amp;H80 = 128) is also reused below as the size of the job arrays.
    ''' </summary>
    Public Const PRINTER_STATUS_PAUSED As Integer = &H1
    Public Const PRINTER_STATUS_ERROR As Integer = &H2
    Public Const PRINTER_STATUS_PENDING_DELETION As Integer = &H4
    Public Const PRINTER_STATUS_PAPER_JAM As Integer = &H8
    Public Const PRINTER_STATUS_PAPER_OUT As Integer = &H10
    Public Const PRINTER_STATUS_MANUAL_FEED As Integer = &H20
    Public Const PRINTER_STATUS_PAPER_PROBLEM As Integer = &H40
    Public Const PRINTER_STATUS_OFFLINE As Integer = &H80
    Public Const PRINTER_STATUS_IO_ACTIVE As Integer = &H100
    Public Const PRINTER_STATUS_BUSY As Integer = &H200
    Public Const PRINTER_STATUS_PRINTING As Integer = &H400
    Public Const PRINTER_STATUS_OUTPUT_BIN_FULL As Integer = &H800
    Public Const PRINTER_STATUS_NOT_AVAILABLE As Integer = &H1000
    Public Const PRINTER_STATUS_WAITING As Integer = &H2000
    Public Const PRINTER_STATUS_PROCESSING As Integer = &H4000
    Public Const PRINTER_STATUS_INITIALIZING As Long = &H8000
    Public Const PRINTER_STATUS_WARMING_UP As Integer = &H10000
    Public Const PRINTER_STATUS_TONER_LOW As Integer = &H20000
    Public Const PRINTER_STATUS_NO_TONER As Integer = &H40000
    Public Const PRINTER_STATUS_PAGE_PUNT As Integer = &H80000
    Public Const PRINTER_STATUS_USER_INTERVENTION As Integer = &H100000
    Public Const PRINTER_STATUS_OUT_OF_MEMORY As Integer = &H200000
    Public Const PRINTER_STATUS_DOOR_OPEN As Integer = &H400000

    Public Const PRINTER_ATTRIBUTE_QUEUED As Integer = &H1
    Public Const PRINTER_ATTRIBUTE_DIRECT As Integer = &H2
    Public Const PRINTER_ATTRIBUTE_DEFAULT As Integer = &H4
    Public Const PRINTER_ATTRIBUTE_SHARED As Integer = &H8
    Public Const PRINTER_ATTRIBUTE_NETWORK As Integer = &H10
    Public Const PRINTER_ATTRIBUTE_HIDDEN As Integer = &H20
    Public Const PRINTER_ATTRIBUTE_LOCAL As Integer = &H40

    Public Const NO_PRIORITY As Integer = 0
    Public Const MAX_PRIORITY As Integer = 99
    Public Const MIN_PRIORITY As Integer = 1
    Public Const DEF_PRIORITY As Integer = 1
#End Region
    Public hPrinter As IntPtr
    ''' <summary>
    ''' Set to the open spooler handle on each polling pass of GetPrinterMultInfos.
    ''' </summary>
    Public ThisPrinterHanlde As IntPtr
    ''' <summary>
    ''' Space-delimited job IDs such as " 5  7 ", built by PrinterQueueItems; GetPrinterMultInfos
    ''' treats any job listed here as already seen.
    ''' </summary>
    Public PrintIDsForSaveDocument As String
    ''' <summary>
    ''' Read by the Loop Until test in GetPrinterMultInfos; it can only change mid-loop through code
    ''' that runs during Application.DoEvents.
    ''' </summary>
    Public Abort As Boolean
    Public IsFirstPrint As Boolean
    ''' <summary>
    ''' ThisPrintID and ThisJobDateTime identify the job GetPrinterMultInfos picked, so later passes
    ''' keep following that same job.
    ''' </summary>
    Public ThisPrintID As Integer
    Public SubmitForPrintDate As String
    Public PrinterStatus As String

#Region "Get Printing States"
    Public Const CAPS1 As Integer = 94 '其他位置..
    Public Const C1_TRANSPARENT As Integer = &H1 'NEWTRANSPARENT
    Public Const NEWTRANSPARENT As Integer = 3 '透明度
    Public Const QUERYROPSUPPORT As Integer = 40
    Public Const SELECTDIB As Integer = 41 '绘图

    Public Structure DEVMODE
        <VBFixedString(32)> Public dmDeviceName As String
        Public dmSpecVersion As Integer
        Public dmDriverVersion As Integer
        Public dmSize As Integer
        Public dmDriverExtra As Integer
        Public dmFields As Integer
        Public dmOrientation As Integer
        Public dmPaperSize As Integer
        Public dmPaperLength As Integer
        Public dmPaperWidth As Integer
        Public dmScale As Integer
        Public dmCopies As Integer
        Public dmDefaultSource As Integer
        Public dmPrintQuality As Integer
        Public dmColor As Integer
        Public dmDuplex As Integer
        Public dmYResolution As Integer
        Public dmTTOption As Integer
        Public dmCollate As Integer
        <VBFixedString(32)> Public dmFormName As String
        Public dmUnusedPadding As Integer
        Public dmBitsPerPel As Integer
        Public dmPelsWidth As Integer
        Public dmPelsHeight As Integer
        Public dmDisplayFlags As Integer
        Public dmDisplayFrequency As Integer
    End Structure

    Public Structure JOBINFO
        Public JobID As Integer
        Public Status As String
        Public TotalPages As String
        Public pDocuement As String
    End Structure

    ''' <summary>
    ''' Raw record as the spooler writes it: string fields are Integer addresses into the EnumJobs
    ''' buffer and are only meaningful until that buffer is freed.
    ''' </summary>
    Public Structure JOB_INFO_1_API
        Public JobId As Integer
        Public pPrinterName As Integer
        Public pMachineName As Integer
        Public pUserName As Integer
        Public pDocument As Integer
        Public pDatatype As Integer
        Public pStatus As Integer
        Public Status As Integer
        Public Priority As Integer
        Public Position As Integer
        Public TotalPages As Integer
        Public PagesPrinted As Integer
        Public Submitted As SYSTEMTIME
    End Structure

    ''' <summary>
    ''' Decoded copy of a job, with the address fields turned into text by LPSTRtoSTRING.
    ''' </summary>
    Public Structure JOB_INFO_1
        Public JobId As Integer
        Public pPrinterName As String
        Public pMachineName As String
        Public pUserName As String
        Public pDocument As String
        Public pDatatype As String
        Public pStatus As String
        Public Status As Integer
        Public Priority As Integer
        Public Position As Integer
        Public TotalPages As Integer
        Public PagesPrinted As Integer
        Public Submitted As SYSTEMTIME
    End Structure

    ''' <summary>
    ''' The level-2 record that GetPrinter (ANSI) writes; only Status is read.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Public Structure PRINTER_INFO_2
        Public pServerName As String
        Public pPrinterName As String
        Public pShareName As String
        Public pPortName As String
        Public pDriverName As String
        Public pComment As String
        Public pLocation As String
        Public pDevMode As IntPtr
        Public pSepFile As String
        Public pPrintProcessor As String
        Public pDatatype As String
        Public pParameters As String
        Public pSecurityDescriptor As IntPtr
        Public Attributes As Integer
        Public Priority As Integer
        Public DefaultPriority As Integer
        Public StartTime As Integer
        Public UntilTime As Integer
        Public Status As Integer
        Public cJobs As Integer
        Public AveragePPM As Integer
    End Structure

    Public Structure PRINTER_DEFAULTS
        Public pDatatype As String
        Public pDevMode As DEVMODE
        Public DesiredAccess As Integer
    End Structure

    ''' <summary>
    ''' Eight 16-bit fields; the Submitted time of each job is joined into text for matching jobs
    ''' across polls.
    ''' </summary>
    Public Structure SYSTEMTIME
        Public wYear As Short
        Public wMonth As Short
        Public wDayOfWeek As Short
        Public wDay As Short
        Public wHour As Short
        Public wMinute As Short
        Public wSecond As Short
        Public wMilliseconds As Short
    End Structure

#Region "Get Printing States"
    ''' <summary>
    ''' Shared by both functions and overwritten on every enumeration; 128 slots, matching the
    ''' JobAry arrays. PrinterQueueItems fills only JobId and Submitted.
    ''' </summary>
    Dim JobsDesc(127) As JOB_INFO_1
#End Region

    Private Const CCHDEVICENAME As Integer = 32
    Private Const CCHFORMNAME As Integer = 32
    Const PRINTER_ACCESS_ADMINISTER = &H4
    Const PRINTER_ACCESS_USE = &H8

    Private Declare Function MapPhysToLin Lib "WinIo.dll" (ByVal PhysAddr As Integer, ByVal PhysSize As Integer, ByRef PhysMemHandle As Object) As Integer
    Private Declare Function UnmapPhysicalMemory Lib "WinIo.dll" (ByVal PhysMemHandle As Object, ByVal LinAddr As Object) As Boolean
    Private Declare Function GetPhysLong Lib "WinIo.dll" (ByVal PhysAddr As Integer, ByRef PhysVal As Integer) As Boolean
    Private Declare Function SetPhysLong Lib "WinIo.dll" (ByVal PhysAddr As Integer, ByVal PhysVal As Integer) As Boolean
    Private Declare Function GetPortVal Lib "WinIo.dll" (ByVal PortAddr As Integer, ByRef PortVal As Integer, ByVal bSize As Byte) As Boolean
    Private Declare Function SetPortVal Lib "WinIo.dll" (ByVal PortAddr As Integer, ByVal PortVal As Integer, ByVal bSize As Byte) As Boolean
    Private Declare Function InitializeWinIo Lib "WinIo.dll" () As Boolean
    Private Declare Function ShutdownWinIo Lib "WinIo.dll" () As Boolean
    Private Declare Function InstallWinIoDriver Lib "WinIo.dll" (ByVal DriverPath As String, ByVal Mode As Integer) As Boolean
    Private Declare Function RemoveWinIoDriver Lib "WinIo.dll" () As Boolean

    Public IOStat As Boolean
    Public JobIDs As String
    Public SubmittedDateTimes As String
    Public ThisJobID As String
    Public ThisJobDateTime As String
    ' 打印"队列"中“"打印文件任务"的状态
    Private Declare Function OpenPrinter Lib "winspool.drv" Alias "OpenPrinterA" (ByVal pPrinterName As String, ByRef phPrinter As Integer, ByVal pDefault As PRINTER_DEFAULTS) As Integer
    Private Declare Function EnumJobs Lib "winspool.drv" Alias "EnumJobsA" (ByVal hPrinter As Integer, ByVal FirstJob As Integer, ByVal NoJobs As Integer, ByVal Level As Integer, ByVal pJob As Integer, ByVal cdBuf As Integer, ByRef pcbNeeded As Integer, ByRef pcReturned As Integer) As Integer
    Private Declare Function CloseHandle Lib "kernel32.dll" (ByVal hObject As Integer) As Integer
    Private Declare Function ClosePrinter Lib "winspool.drv" (ByVal hPrinter As Integer) As Integer
    Private Declare Function HeapAlloc Lib "kernel32.dll" (ByVal hHeap As Integer, ByVal dwFlags As Integer, ByVal dwBytes As Integer) As Integer
    Private Declare Function GetProcessHeap Lib "kernel32.dll" () As Integer
    Private Declare Function HeapFree Lib "kernel32.dll" (ByVal hHeap As Integer, ByVal dwFlags As Integer, ByVal lpMem As VariantType) As Integer

    ' 取得打印机当前状态
    Function GetPrinterStatus(ByVal PrinterName As String) As String
        Dim lPrinterStatus As Integer = -1
        Dim strPrinterInfo As String = ""
        Select Case lPrinterStatus
            Case 1, 2
                strPrinterInfo = "未知"
            Case 3
                strPrinterInfo = "就绪"
            Case 4, 7
                strPrinterInfo = "正在打印"
            Case 5
                strPrinterInfo = "警告"
            Case 6
                strPrinterInfo = "暂停"
            Case 8
                strPrinterInfo = "脱机"
            Case Else
                strPrinterInfo = "错误"
        End Select
        GetPrinterStatus = strPrinterInfo
    End Function


    ''' <summary>
    ''' Returns the number of queued jobs, or 0 if the printer cannot be opened or has no jobs; the
    ''' ByRef strings receive the ID list and the matching submit-time list.
    ''' </summary>
    Public Function PrinterQueueItems(ByVal sPrinterName As String, ByRef JobIDs As String, ByRef SubmittedDateTimes As String) As Integer
        Dim dft As PRINTER_DEFAULTS
        Dim ret As Boolean
        Dim lhPrinter As IntPtr
        JobIDs = ""
        SubmittedDateTimes = ""
        ' Bounds 0 to 127 give 128 records, and EnumJobs below is asked for at most 127 jobs, so
        ' CopyJobs stays inside the array.
        Dim JobAry(PRINTER_STATUS_OFFLINE - 1) As JOB_INFO_1_API
        Dim l1 As Integer
        Dim l2 As Integer
        Dim l4 As Integer
        Dim i As Integer

        dft.pDatatype = Nothing
        ' The DEVMODE record size is stored in dmSize, the usual way the receiving API learns
        ' which layout it was given.
        dft.pDevMode.dmSize = Len(dft.pDevMode)
        dft.DesiredAccess = PRINTER_ACCESS_USE
        ' Get the printer handle
        On Error Resume Next
        ' OpenPrinter returns nonzero on success; on failure the function returns 0 with both
        ' strings still empty.
        ret = OpenPrinter(sPrinterName, lhPrinter, dft)
        ' Is error ?
        If ret = 0 Then
            ' Yes return it
            Exit Function
        End If
        On Error Resume Next
        ' With a zero buffer size, this call only reports the bytes needed (l1) and writes no
        ' records; l1 = 0 means the queue is empty.
        ret = EnumJobs(lhPrinter, 0, PRINTER_STATUS_OFFLINE - 1, 1, l4, 0, l1, l2)
        ' Cleared before the empty-queue exit, so an empty queue also leaves no job marked as
        ' already seen.
        PrintIDsForSaveDocument = ""
        If l1 = 0 Then
            PrinterQueueItems = 0
            ret = ClosePrinter(lhPrinter)
            Exit Function
        End If
        ' The second call fills the l1-byte heap block and sets l2 to the number of records
        ' actually written.
        l4 = HeapAlloc(GetProcessHeap(), 0, l1)
        ret = EnumJobs(lhPrinter, 0, PRINTER_STATUS_OFFLINE - 1, 1, l4, l1, l1, l2)
        CopyJobs(New IntPtr(l4), l2, JobAry)
        Dim StrSubmitted As String
        For i = 0 To l2 - 1
            JobsDesc(i).JobId = JobAry(i).JobId
            JobsDesc(i).Submitted = JobAry(i).Submitted
            ' Parts are joined without zero padding, so a month of 3 gives "3" and not "03";
            ' GetPrinterMultInfos builds the same text, so the two can be compared.
            StrSubmitted = JobsDesc(i).Submitted.wYear & "-" & JobsDesc(i).Submitted.wMonth & "-" & JobsDesc(i).Submitted.wDay & " " & JobsDesc(i).Submitted.wHour & ":" & JobsDesc(i).Submitted.wMinute & ":" & JobsDesc(i).Submitted.wSecond & "." & JobsDesc(i).Submitted.wMilliseconds
            ' IDs are wrapped in spaces so that searching for " 12 " cannot match inside " 112 ".
            If InStr(JobIDs, " " & JobAry(i).JobId & " ") = 0 Then
                ' The list is rebuilt from PrintIDsForSaveDocument and stored back, so both hold
                ' it: IDs 5 then 7 give " 5 " and then " 5  7 ".
                JobIDs = PrintIDsForSaveDocument & " " & JobsDesc(i).JobId & " "
                PrintIDsForSaveDocument = JobIDs
                SubmittedDateTimes = SubmittedDateTimes & " " & StrSubmitted & " "
            End If
        Next
        If l4 <> 0 Then
            HeapFree(GetProcessHeap(), 0, l4)
        End If
        ' l2 counts every record returned, including any whose ID was skipped as a repeat.
        PrinterQueueItems = l2
        ret = ClosePrinter(lhPrinter)
    End Function

    ' 读取并分析不同的字符串信息
    Function TrimStr(ByVal strName As String) As String
        Dim intPos As Integer
        ' Cuts at the first Chr(0): "ab" & Chr(0) & "cd" gives "ab"; text with no zero is returned
        ' unchanged.
        intPos = InStr(strName, Chr(0))
        If intPos > 0 Then
            TrimStr = Left(strName, intPos - 1)
        Else
            TrimStr = strName
        End If
    End Function

    ''' <summary>
    ''' Copies nJobs JOB_INFO_1 records from the spooler's buffer into JobAry.
    ''' </summary>
    Public Sub CopyJobs(ByVal pBuf As IntPtr, ByVal nJobs As Integer, ByVal JobAry() As JOB_INFO_1_API)
        ' The stride is the marshalled record size, so record n starts n * sz bytes after pBuf;
        ' nJobs must not exceed JobAry.Length.
        Dim sz As Integer = Marshal.SizeOf(GetType(JOB_INFO_1_API))
        For n As Integer = 0 To nJobs - 1
            ' The array is a reference type, so records stored here are visible to the caller even
            ' though JobAry is passed ByVal.
            JobAry(n) = CType(Marshal.PtrToStructure(pBuf + n * sz, GetType(JOB_INFO_1_API)), JOB_INFO_1_API)
        Next
    End Sub

    ''' <summary>
    ''' The ANSI string ends at its terminating zero; a null pointer gives "".
    ''' </summary>
    Public Function LPSTRtoSTRING(ByVal lngPointer As Integer) As String
        Dim strBuffer As String
        ' A zero address gives "" without reading memory; TrimStr then also removes anything after
        ' an embedded Chr(0).
        strBuffer = If(lngPointer = 0, "", Marshal.PtrToStringAnsi(New IntPtr(lngPointer)))
        strBuffer = TrimStr(strBuffer)
        LPSTRtoSTRING = strBuffer
    End Function

    ''' <summary>
    ''' Polls the queue until the watched job is done, the user aborts, or no matching job is found.
    ''' It returns the job count as text: "0" for an empty queue, and Nothing if the printer cannot
    ''' be opened. HasPrinted and PrintSum are increased at the end.
    ''' </summary>
    Public Function GetPrinterMultInfos(ByVal PrinterName As String, ByRef JobsInQuences As Integer, ByVal MonitorFilename As String, ByVal TotalForPrint As Integer, ByRef HasPrinted As Integer, Optional ByRef PrintLabelProg As Label = Nothing, Optional PB As ProgressBar = Nothing, Optional ByRef DataGrid As DataGridView = Nothing, Optional DGRow As Int32 = 0, Optional DGCol As Int32 = 6, Optional ByRef PrintSum As Int64 = 0, Optional ByVal PrintPrice As Integer = 50, Optional ByRef PrintSumLabel As Label = Nothing) As String
        Dim lhPrinter As Integer
        Dim dft As PRINTER_DEFAULTS
        Dim JobAry(PRINTER_STATUS_OFFLINE - 1) As JOB_INFO_1_API
        Dim iCount As Integer
        Dim l1 As Integer
        Dim l2 As Integer
        Dim l4 As Integer
        Dim k As Integer
        Dim ret As Boolean
        Dim CurrentPrinterStatus As Int32 = -1
        Dim JobIDtoBeFetched As Int32
        Dim IsNotSameJobNo As Boolean = True
        ' The spooler document name is compared for exact equality below, so a path such as
        ' "C:\a\report.docx" is reduced to "report.docx"; "PDF Document" is compared as given.
        If MonitorFilename <> "PDF Document" Then
            MonitorFilename = System.IO.Path.GetFileName(MonitorFilename)
        End If
        ' No locals shadow these names here, so the module-level lists are emptied;
        ' SubmittedDateTimes therefore stays "" during the whole call.
        JobIDs = ""
        SubmittedDateTimes = ""

        dft.pDatatype = Nothing
        dft.pDevMode.dmSize = Len(dft.pDevMode)
        dft.DesiredAccess = PRINTER_ACCESS_USE
        ' Return if error
        On Error Resume Next
        ret = OpenPrinter(PrinterName, lhPrinter, dft)
        If ret = 0 Then Exit Function

        'State the printer status code whether is a MISSED PAPER status
        Do
            ThisPrinterHanlde = lhPrinter
            ' Read the total objects number
            ret = EnumJobs(lhPrinter, 0, PRINTER_STATUS_OFFLINE - 1, 1, l4, 0, l1, l2)
            ' The String return gets "0" for an empty queue; k is not reassigned on that path.
            If l1 = 0 Then
                GetPrinterMultInfos = 0
            Else
                l4 = HeapAlloc(GetProcessHeap(), 0, l1)
                ret = EnumJobs(lhPrinter, 0, PRINTER_STATUS_OFFLINE - 1, 1, l4, l1, l1, l2)
                CopyJobs(New IntPtr(l4), l2, JobAry)
                ' Reports every queued job, not only the watched one.
                JobsInQuences = l2
                For k = 0 To l2 - 1
                    JobsDesc(k).pStatus = LPSTRtoSTRING(JobAry(k).pStatus)
                    JobsDesc(k).pDocument = LPSTRtoSTRING(JobAry(k).pDocument)
                    JobsDesc(k).JobId = JobAry(k).JobId
                    JobsDesc(k).Status = JobAry(k).Status
                    JobsDesc(k).TotalPages = JobAry(k).TotalPages
                    JobsDesc(k).PagesPrinted = JobAry(k).PagesPrinted
                    ' A job that reports 0 printed pages is shown as if all its pages were
                    ' printed.
                    If JobsDesc(k).PagesPrinted = 0 Then JobsDesc(k).PagesPrinted = JobsDesc(k).TotalPages
                    JobsDesc(k).Submitted = JobAry(k).Submitted

                    If JobsDesc(k).pDocument = MonitorFilename Then
                        Dim StrSubmitted As String = JobsDesc(k).Submitted.wYear & "-" & JobsDesc(k).Submitted.wMonth & "-" & JobsDesc(k).Submitted.wDay & " " & JobsDesc(k).Submitted.wHour & ":" & JobsDesc(k).Submitted.wMinute & ":" & JobsDesc(k).Submitted.wSecond & "." & JobsDesc(k).Submitted.wMilliseconds
                        ' Not binds before And, which binds before Or. With SubmittedDateTimes
                        ' empty, a job is taken when its ID is absent from
                        ' PrintIDsForSaveDocument, or when it is the job picked on an earlier pass
                        ' (same ID and same time text).
                        If Not PrintIDsForSaveDocument.Contains(" " & JobsDesc(k).JobId & " ") And Not SubmittedDateTimes.Contains(" " & StrSubmitted & " ") Or (ThisPrintID = JobsDesc(k).JobId And ThisJobDateTime = StrSubmitted) Then
                            ThisPrintID = JobsDesc(k).JobId
                            ThisJobDateTime = StrSubmitted
                            ' Exit For leaves k on the match; if the loop runs to the end, k
                            ' equals l2, which is what the k < l2 test below relies on.
                            JobIDtoBeFetched = k
                            IsNotSameJobNo = False
                            Exit For
                        End If
                    End If
                Next
                ' 检测打印机状态，在卡纸、缺纸等状态发生时提示使用者尽快处理
                Dim PrinterNames As String = PrinterName
                Dim GetPrinterStatusValue As Int32 = 0
                Dim PrinterStateValue As String = ""
                Dim PrintItemStateValue As String = ""
                ' The numeric status and its text come from Form1; the text is kept in the
                ' module-level PrinterStatus for other code to read.
                CurrentPrinterStatus = Form1.GetPrinterStatusCodeInt(PrinterNames, GetPrinterStatusValue, PrinterStateValue, PrintItemStateValue)
                PrinterStatus = Form1.GetPrinterStatusMessage(CurrentPrinterStatus, PrinterName)

                ' States such as an open door, an error, no toner, a full output bin, a jam, no
                ' paper or a need for user action show a modal box. This pauses polling until it
                ' is dismissed, and the box returns on later passes while the state lasts.
                Select Case PrinterStatus
                    Case "就绪"
                    Case "忙"
                    Case "门开"
                        MsgBox("打印机机舱被开启，其合闭上打印机机舱！", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "消息")
                    Case "错误"
                        MsgBox("打印机故障，即检查排查以恢复！", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "消息")
                    Case "初始化"
                    Case "打印中"
                    Case "须手工送纸"
                        MsgBox("请人工双面打印时人工送纸打印反面！", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "消息")
                    Case "无墨粉"
                        MsgBox("请先安装墨盒！", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "消息")
                    Case "打印机不存在"
                    Case "脱机"
                    Case "内存益处"
                    Case "纸盒满"
                        MsgBox("纸盒已打印满，请取走已打印的资料！", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "消息")
                    Case "当前页无法打印"
                    Case "卡纸"
                        MsgBox("卡纸了，请取走卡纸后再继续！", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "消息")
                    Case "缺纸"
                        MsgBox("打印纸用尽，请补充打印纸后再继续！", MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "消息")
                    Case "打印纸问题"
                    Case "暂停"
                    Case "正在删除"
                    Case "正在打印中..."
                    Case "正在处理中..."
                    Case "墨粉不足"
                    Case "须用户干预"
                        MsgBox("请按打印机报告的要求处理后再行恢复打印！", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "消息")
                    Case "等待中..."
                    Case "预热中..."
                    Case "未知状态"
                End Select

                If k < l2 Then
                ' An unchanged page count adds to iCount and waits another 500 ms; a change resets
                ' the counter. Either way, PagesPrinted ends up equal to TotalPages.
                If JobsDesc(k).PagesPrinted = JobAry(k).TotalPages Then
                    iCount = iCount + 1
                    Thread.Sleep(500)
                    If iCount > 5 Then
                        IsNotSameJobNo = True
                        Exit Do
                    End If
                Else
                    iCount = 0
                    JobsDesc(k).PagesPrinted = JobAry(k).TotalPages
                End If
                If JobsDesc(k).PagesPrinted = 0 Then JobsDesc(k).PagesPrinted = JobAry(k).TotalPages
                ' The displayed page is TotalPages + 1: with 3 pages and TotalForPrint 10, the
                ' text ends in "4/10" and the progress bar gets 40.
                If PrintLabelProg IsNot Nothing Then PrintLabelProg.Text = "正在打印中..." & JobsDesc(k).PagesPrinted + 1 & "/" & TotalForPrint
                If DataGrid IsNot Nothing Then
                    DataGrid.Rows(DGRow).Cells(DGCol).Value = "正在打印中..." & JobsDesc(k).PagesPrinted + 1 & "/" & TotalForPrint
                End If
                If PB IsNot Nothing Then PB.Value = ((JobsDesc(k).PagesPrinted + 1) / TotalForPrint) * 100
                ' PrintPrice is in hundredths: PrintSum 0, 4 pages at 50 gives (0 + 4 * 50) / 100
                ' = 2, shown as "共2元".
                If PrintSumLabel IsNot Nothing Then PrintSumLabel.Text = "共" & Math.Round((PrintSum + (JobsDesc(k).PagesPrinted + 1) * PrintPrice) / 100, 2) & "元"
                End If
                Thread.Sleep(1000)
                ' Lets queued window messages run, so control updates paint and a UI handler can
                ' set Abort between polls.
                Application.DoEvents()
                ' The buffer is allocated and freed on every pass; numeric fields copied into
                ' JobAry remain usable, but their address fields do not.
                If l4 <> 0 Then HeapFree(GetProcessHeap(), 0, l4)
                GetPrinterMultInfos = l2

            End If
            Thread.Sleep(1000)
            Application.DoEvents()
            ' if others is all the same,but the jobId and submittedTime is not the same,to auto go throught
            On Error Resume Next
            ' Ends polling once the spooler reports at least TotalForPrint - 1 pages (9 when
            ' printing 10), or when this pass found no matching job.
            If JobAry(k).TotalPages >= TotalForPrint - 1 Or IsNotSameJobNo = True Then Exit Do

        Loop Until Abort = True Or iCount >= 5
        ret = ClosePrinter(lhPrinter)
        ' Uses the last pass's values: a job reporting 3 pages adds 4 to HasPrinted, and with
        ' PrintPrice 50 adds 200 to PrintSum.
        HasPrinted = HasPrinted + JobAry(k).TotalPages + 1
        ' PrintSum is only increased when a PrintSumLabel was passed, so callers that omit the
        ' label get no running total.
        If PrintSumLabel IsNot Nothing Then PrintSum = PrintSum + (JobsDesc(k).PagesPrinted + 1) * PrintPrice
    End Function

#End Region
End Module
