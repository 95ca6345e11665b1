''' <summary>
''' Starts the built TelteLio.exe under mono with one tab-joined argument, as its caller does, and waits for it.
''' </summary>
Public Module RunTelteLio
    ''' <summary>What the last run wrote to its standard output.</summary>
    Public Said As String

    Public Function Run(ParamArray fields() As String) As Integer
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TelteLio.exe")
        Dim info As New ProcessStartInfo("mono", """" & exe & """ """ & String.Join(ControlChars.Tab, fields) & """") With {
            .UseShellExecute = False, .WorkingDirectory = Path.GetTempPath(), .RedirectStandardOutput = True}
        Using p As Process = Process.Start(info)
            Dim output As Task(Of String) = p.StandardOutput.ReadToEndAsync()
            If Not p.WaitForExit(120000) Then p.Kill() : Throw New TimeoutException("TelteLio did not end")
            Said = output.Result
            Return p.ExitCode
        End Using
    End Function

    ''' <summary>A new empty folder for one test's files.</summary>
    Public Function NewFolder() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "telte-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function
End Module
