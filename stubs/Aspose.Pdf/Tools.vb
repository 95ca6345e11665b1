' Stand-in for Aspose.Pdf (a paid library that can't be had): helpers that hand page rendering on to poppler-utils' pdftoppm.
Imports System.Diagnostics

Namespace Global.Aspose.Pdf
    Friend Module Tools
        ''' <summary>Runs an outside program and waits; a failure raises with its error output.</summary>
        Friend Sub Run(fileName As String, arguments As String)
            Dim info As New ProcessStartInfo(fileName, arguments) With {
                .UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True, .CreateNoWindow = True}
            Using p As Process = Process.Start(info)
                Dim errText As String = p.StandardError.ReadToEnd()
                p.StandardOutput.ReadToEnd()
                p.WaitForExit()
                If p.ExitCode <> 0 Then Throw New IOException(fileName & " failed (" & p.ExitCode & "): " & errText)
            End Using
        End Sub

        Friend Function NewTempDir() As String
            Dim dir As String = Path.Combine(Path.GetTempPath(), "aspose-pdf-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(dir)
            Return dir
        End Function

        Friend Function Quote(s As String) As String
            Return """" & s.Replace("\", "\\").Replace("""", "\""") & """"
        End Function

        ''' <summary>Renders one page (1-based) of a PDF given as bytes with pdftoppm; returns the picture file's bytes.</summary>
        Friend Function RenderPage(pdf As Byte(), pageNumber As Integer, options As String) As Byte()
            Dim dir As String = NewTempDir()
            Try
                Dim src As String = Path.Combine(dir, "in.pdf")
                File.WriteAllBytes(src, pdf)
                Run("pdftoppm", "-f " & pageNumber & " -l " & pageNumber & " " & options & " -singlefile " & Quote(src) & " " & Quote(Path.Combine(dir, "out")))
                Dim outFile As String = Directory.GetFiles(dir, "out.*")(0)
                Return File.ReadAllBytes(outFile)
            Finally
                Directory.Delete(dir, True)
            End Try
        End Function

        ' The pixels (RGB, 8 bits each) of a binary PPM as pdftoppm writes it.
        Friend Function ReadPpm(ppm As Byte(), ByRef width As Integer, ByRef height As Integer) As Byte()
            Dim fields As New List(Of String)
            Dim pos As Integer = 0
            While fields.Count < 4
                While Char.IsWhiteSpace(ChrW(ppm(pos)))
                    pos += 1
                End While
                If ppm(pos) = AscW("#"c) Then
                    While ppm(pos) <> 10
                        pos += 1
                    End While
                    Continue While
                End If
                Dim start As Integer = pos
                While Not Char.IsWhiteSpace(ChrW(ppm(pos)))
                    pos += 1
                End While
                fields.Add(System.Text.Encoding.ASCII.GetString(ppm, start, pos - start))
            End While
            If fields(0) <> "P6" Then Throw New InvalidDataException("pdftoppm did not write a colour PPM.")
            width = CInt(fields(1)) : height = CInt(fields(2))
            Dim pixels(width * height * 3 - 1) As Byte
            Buffer.BlockCopy(ppm, pos + 1, pixels, 0, pixels.Length)
            Return pixels
        End Function
    End Module
End Namespace
