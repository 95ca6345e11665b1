' Stand-in for CutMedia32.exe (an outside ffmpeg-style media cutter that can't be had): hands its arguments on to Debian's ffmpeg.
Imports System.Diagnostics

Friend Module CutMedia32Program
    ''' <summary>Runs ffmpeg with the same arguments and returns its exit code.</summary>
    Function Main(args As String()) As Integer
        ' Mono splits Arguments as a POSIX shell does: inside double quotes \ " $ ` are escaped by a backslash.
        Dim quoted As IEnumerable(Of String) = args.Select(Function(a) """" & System.Text.RegularExpressions.Regex.Replace(a, "([\\""$`])", "\$1") & """")
        Dim info As New ProcessStartInfo("ffmpeg", String.Join(" ", quoted)) With {.UseShellExecute = False}
        Using p As Process = Process.Start(info)
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function
End Module
