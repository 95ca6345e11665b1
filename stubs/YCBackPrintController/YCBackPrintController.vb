' Stand-in for YCBackPrintController.exe (an outside print helper that can't be had): prints the PDF it is given with CUPS' lp and writes its progress to TordeLinTools\Default\Printing.
Imports System.Diagnostics
Imports System.Text.RegularExpressions

Friend Module PrintController
    ''' <summary>
    ''' Takes the tab-separated fields QuaveLin's StartPrint passes: app folder, PDF, printer, copies, collate, duplex,
    ''' total pages (collate and duplex are 0 or nonzero). Sends the PDF to the printer with the copies asked, then
    ''' follows the job until CUPS has finished or dropped it, writing "正在打印...N", N being the pages of one copy
    ''' printed so far, as QuaveLin reads it. Returns 0 when the job printed, 1 otherwise.
    ''' </summary>
    Function Main() As Integer
        Dim fields As String() = Arguments()
        If fields.Length < 7 Then Return 2
        Dim pdf As String = fields(1), printer As String = fields(2), copies As Integer = Math.Max(1, CInt(Val(fields(3))))
        Dim total As Integer = CInt(Val(fields(6)))
        SaveSetting("TordeLinTools", "Default", "Printing", "正在打印...0")
        ' A document of no pages (the colour part of a file without colour pages) leaves the printer alone.
        If total < 1 Then Return 0
        Dim options As String = "-d " & printer & " -n " & copies
        If Val(fields(4)) <> 0 Then options &= " -o collate=true"
        options &= If(Val(fields(5)) <> 0, " -o sides=two-sided-long-edge", " -o sides=one-sided")
        Dim answer As Match = Regex.Match(Run("lp", options & " """ & pdf & """"), "request id is \S+-(\d+)")
        If Not answer.Success Then Return 1
        Dim state As String, printed As Integer
        Do
            Threading.Thread.Sleep(500)
            Dim attributes As String = Run("ipptool", "-tv ipp://localhost/jobs/" & answer.Groups(1).Value & " get-job-attributes.test")
            state = Regex.Match(attributes, "job-state \(enum\) = (\S+)").Groups(1).Value
            printed = Math.Min(total, CInt(Val(Regex.Match(attributes, "job-impressions-completed \(integer\) = (\d+)").Groups(1).Value)) \ copies)
            If state = "completed" Then printed = total
            SaveSetting("TordeLinTools", "Default", "Printing", "正在打印..." & printed)
        Loop Until state = "completed" OrElse state = "canceled" OrElse state = "aborted" OrElse state = ""
        ' QuaveLin reads the setting before it looks whether this program has ended: staying a moment lets it read the last count.
        Threading.Thread.Sleep(1000)
        Return If(state = "completed", 0, 1)
    End Function

    ''' <summary>The fields of the command line: split at tabs, as given; when the tabs were lost on the way
    ''' (a program started under Mono gets its line split at white space), the arguments as they came.</summary>
    Private Function Arguments() As String()
        Dim line As String = Command()
        If line.Contains(vbTab) Then Return line.Split(vbTab(0))
        Return Environment.GetCommandLineArgs().Skip(1).ToArray()
    End Function

    Private Function Run(program As String, arguments As String) As String
        Dim start As New ProcessStartInfo(program, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        start.EnvironmentVariables("LC_ALL") = "C"
        Using p As Process = Process.Start(start)
            Dim text As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return text
        End Using
    End Function
End Module
