' Stand-in for winspool.drv (the Windows print spooler, which can't be had): the functions the parts call, answered from CUPS (lpstat, lpoptions, cupsdisable, cupsenable, cancel).
Imports System.Diagnostics
Imports System.Globalization
Imports System.Runtime.InteropServices

Namespace Global
    Public Module winspool
        Private Const PRINTER_STATUS_PAUSED As Integer = &H1
        Private Const PRINTER_STATUS_PRINTING As Integer = &H400
        Private Const PRINTER_ATTRIBUTE_DEFAULT As Integer = &H4
        Private Const PRINTER_ATTRIBUTE_LOCAL As Integer = &H40

        ''' <summary>The level-2 record as the spooler lays it out; its strings are written after it in the buffer.</summary>
        <StructLayout(LayoutKind.Sequential)>
        Private Structure PRINTER_INFO_2
            Public pServerName, pPrinterName, pShareName, pPortName, pDriverName, pComment, pLocation, pDevMode As IntPtr
            Public pSepFile, pPrintProcessor, pDatatype, pParameters, pSecurityDescriptor As IntPtr
            Public Attributes, Priority, DefaultPriority, StartTime, UntilTime, Status, cJobs, AveragePPM As Integer
        End Structure

        ''' <summary>The level-1 job record; its strings are written after the records in the buffer.</summary>
        <StructLayout(LayoutKind.Sequential)>
        Private Structure JOB_INFO_1
            Public JobId As Integer
            Public pPrinterName, pMachineName, pUserName, pDocument, pDatatype, pStatus As IntPtr
            Public Status, Priority, Position, TotalPages, PagesPrinted As Integer
            Public wYear, wMonth, wDayOfWeek, wDay, wHour, wMinute, wSecond, wMilliseconds As Short
        End Structure

        Private ReadOnly Queues As New Dictionary(Of IntPtr, String)
        Private LastHandle As Integer

        ''' <summary>Runs a CUPS command in the C locale; returns its exit code and what it wrote.</summary>
        Private Function Cups(command As String, arguments As String, Optional ByRef output As String = Nothing) As Integer
            Dim start As New ProcessStartInfo(command, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
            start.EnvironmentVariables("LC_ALL") = "C"
            Try
                Using p As Process = Process.Start(start)
                    output = p.StandardOutput.ReadToEnd()
                    p.StandardError.ReadToEnd()
                    p.WaitForExit()
                    Return p.ExitCode
                End Using
            Catch ex As ComponentModel.Win32Exception
                output = ""
                Return -1
            End Try
        End Function

        ''' <summary>A handle for an installed CUPS queue of that name.</summary>
        Public Function OpenPrinter(pPrinterName As String, ByRef phPrinter As IntPtr, pDefault As IntPtr) As Boolean
            phPrinter = IntPtr.Zero
            If String.IsNullOrEmpty(pPrinterName) OrElse Cups("lpstat", "-p " & pPrinterName) <> 0 Then Return False
            SyncLock Queues
                LastHandle += 1
                phPrinter = New IntPtr(LastHandle)
                Queues(phPrinter) = pPrinterName
            End SyncLock
            Return True
        End Function

        Public Function ClosePrinter(hPrinter As IntPtr) As Boolean
            SyncLock Queues
                Return Queues.Remove(hPrinter)
            End SyncLock
        End Function

        Private Function PrinterOf(hPrinter As IntPtr) As String
            SyncLock Queues
                Dim name As String = Nothing
                Queues.TryGetValue(hPrinter, name)
                Return name
            End SyncLock
        End Function

        ''' <summary>The queue's pending jobs as lpstat -o lists them: id, user, size, submit time.</summary>
        Private Function Jobs(printer As String) As List(Of String())
            Dim text As String = ""
            Cups("lpstat", "-o " & printer, text)
            Return text.Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).
                Select(Function(l) l.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)).
                Where(Function(f) f.Length >= 3 AndAlso f(0).StartsWith(printer & "-")).ToList()
        End Function

        ''' <summary>Level 2 only: the queue's name, state (paused when disabled, printing while a job prints) and job count.
        ''' With too small a buffer it gives the size needed in pcbNeeded and returns False.</summary>
        Public Function GetPrinter(hPrinter As IntPtr, dwLevel As Integer, pPrinter As IntPtr, cbBuf As Integer, ByRef pcbNeeded As Integer) As Boolean
            Dim printer As String = PrinterOf(hPrinter)
            If printer Is Nothing OrElse dwLevel <> 2 Then Return False
            Dim state As String = "", fallback As String = ""
            Cups("lpstat", "-p " & printer, state)
            Cups("lpstat", "-d", fallback)
            Dim name As Byte() = Text.Encoding.UTF8.GetBytes(printer & ChrW(0))
            Dim size As Integer = Marshal.SizeOf(GetType(PRINTER_INFO_2))
            pcbNeeded = size + name.Length
            If cbBuf < pcbNeeded OrElse pPrinter = IntPtr.Zero Then Return False
            Dim info As New PRINTER_INFO_2 With {.pPrinterName = pPrinter + size, .Attributes = PRINTER_ATTRIBUTE_LOCAL, .cJobs = Jobs(printer).Count}
            If fallback.Trim().EndsWith(": " & printer) Then info.Attributes = info.Attributes Or PRINTER_ATTRIBUTE_DEFAULT
            If state.Contains(" disabled ") Then
                info.Status = PRINTER_STATUS_PAUSED
            ElseIf state.Contains(" now printing ") Then
                info.Status = PRINTER_STATUS_PRINTING
            End If
            Marshal.StructureToPtr(info, pPrinter, False)
            Marshal.Copy(name, 0, info.pPrinterName, name.Length)
            Return True
        End Function

        ''' <summary>Level 1: the queue's pending jobs from FirstJob on, at most NoJobs. pcReturned gives their number
        ''' on the sizing call too (cdBuf too small), where the parts read it; the records are written when the buffer holds them.</summary>
        Public Function EnumJobs(hPrinter As IntPtr, FirstJob As Integer, NoJobs As Integer, Level As Integer, pInfo As IntPtr, cdBuf As Integer, ByRef pcbNeeded As Integer, ByRef pcReturned As Integer) As Integer
            Dim printer As String = PrinterOf(hPrinter)
            pcReturned = 0
            If printer Is Nothing OrElse Level <> 1 Then Return 0
            Dim list As List(Of String()) = Jobs(printer).Skip(FirstJob).Take(NoJobs).ToList()
            Dim size As Integer = Marshal.SizeOf(GetType(JOB_INFO_1))
            Dim strings As New List(Of Byte)
            pcReturned = list.Count
            pcbNeeded = list.Count * size + list.Sum(Function(f) printer.Length + f(1).Length + 2)
            If cdBuf < pcbNeeded OrElse pInfo = IntPtr.Zero Then Return 0
            Dim tail As IntPtr = pInfo + list.Count * size
            For i As Integer = 0 To list.Count - 1
                Dim f As String() = list(i), submitted As Date
                Dim job As New JOB_INFO_1 With {.JobId = CInt(f(0).Substring(printer.Length + 1)), .Position = i + 1 + FirstJob}
                If Date.TryParseExact(String.Join(" ", f.Skip(3)), "ddd MMM d HH:mm:ss yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, submitted) Then
                    job.wYear = submitted.Year : job.wMonth = submitted.Month : job.wDay = submitted.Day : job.wDayOfWeek = submitted.DayOfWeek
                    job.wHour = submitted.Hour : job.wMinute = submitted.Minute : job.wSecond = submitted.Second
                End If
                job.pPrinterName = tail : tail = CopyString(printer, tail)
                job.pUserName = tail : tail = CopyString(f(1), tail)
                Marshal.StructureToPtr(job, pInfo + i * size, False)
            Next
            Return 1
        End Function

        Private Function CopyString(s As String, target As IntPtr) As IntPtr
            Dim bytes As Byte() = Text.Encoding.ASCII.GetBytes(s & ChrW(0))
            Marshal.Copy(bytes, 0, target, bytes.Length)
            Return target + bytes.Length
        End Function

        ''' <summary>Command 1 pauses the queue (cupsdisable), 2 resumes it (cupsenable), 3 purges its jobs (cancel -a).
        ''' Returns nonzero when done.</summary>
        Public Function SetPrinter(hPrinter As IntPtr, Level As Integer, pPrinter As Byte, Command As Integer) As Integer
            Dim printer As String = PrinterOf(hPrinter)
            If printer Is Nothing Then Return 0
            Select Case Command
                Case 1 : Return If(Cups("cupsdisable", printer) = 0, 1, 0)
                Case 2 : Return If(Cups("cupsenable", printer) = 0, 1, 0)
                Case 3 : Return If(Cups("cancel", "-a " & printer) = 0, 1, 0)
            End Select
            Return 0
        End Function

        ''' <summary>Makes the queue the user's default (lpoptions -d).</summary>
        Public Function SetDefaultPrinter(Name As String) As Boolean
            If String.IsNullOrEmpty(Name) OrElse Cups("lpstat", "-p " & Name) <> 0 Then Return False
            Return Cups("lpoptions", "-d " & Name) = 0
        End Function
    End Module
End Namespace
