' Part of the Aspose.Words, Aspose.Cells and Aspose.Slides stand-ins: hands documents to Debian's LibreOffice (soffice --headless) and reads its PDFs' page sizes with pdfinfo (poppler-utils).
Imports System.Diagnostics
Imports System.Drawing
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace Global.Aspose
    Friend NotInheritable Class LibreOffice
        Private Shared ReadOnly Gate As New Object()
        ' A private LibreOffice profile for this process, so that parallel runs don't share one.
        Private Shared ReadOnly Profile As String = "file://" & Path.Combine(Path.GetTempPath(), "lo-aspose-" & Process.GetCurrentProcess().Id)

        ' A new empty folder under the temp folder.
        Friend Shared Function NewWorkFolder() As String
            Dim folder As String = Path.Combine(Path.GetTempPath(), "aspose-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(folder)
            Return folder
        End Function

        ' Copies a document into a new work folder, so that later changes to the file don't reach it.
        Friend Shared Function CopyIn(fileName As String, baseName As String) As String
            If Not File.Exists(fileName) Then Throw New FileNotFoundException("File not found: " & fileName, fileName)
            Dim copy As String = Path.Combine(NewWorkFolder(), baseName & Path.GetExtension(fileName).ToLowerInvariant())
            File.Copy(fileName, copy)
            Return copy
        End Function

        ' Converts a file with soffice --convert-to (target as "ext:filter:options") and returns the file written.
        Friend Shared Function Convert(source As String, target As String, Optional inFilter As String = Nothing) As String
            Dim outDir As String = NewWorkFolder()
            Dim args As String = "-env:UserInstallation=" & Profile & " --headless --norestore --convert-to " & Quote(target) & " --outdir " & Quote(outDir)
            If inFilter IsNot Nothing Then args &= " --infilter=" & Quote(inFilter)
            SyncLock Gate
                Run("soffice", args & " " & Quote(source), 300000)
            End SyncLock
            Dim written As String() = Directory.GetFiles(outDir)
            If written.Length = 0 Then Throw New IOException("LibreOffice could not convert " & Path.GetFileName(source) & " to " & target)
            Return written(0)
        End Function

        ' The size in points of each page of a PDF, turned pages with width and height swapped.
        Friend Shared Function PdfPageSizes(pdf As String) As List(Of SizeF)
            Dim info As String = Run("pdfinfo", "-f 1 -l 2147483647 " & Quote(pdf), 60000)
            Dim sizes As New List(Of SizeF)
            For Each m As Match In Regex.Matches(info, "^Page\s+\d+ size:\s+([\d.]+) x ([\d.]+)", RegexOptions.Multiline)
                sizes.Add(New SizeF(Single.Parse(m.Groups(1).Value, CultureInfo.InvariantCulture), Single.Parse(m.Groups(2).Value, CultureInfo.InvariantCulture)))
            Next
            For Each m As Match In Regex.Matches(info, "^Page\s+(\d+) rot:\s+(\d+)", RegexOptions.Multiline)
                Dim n As Integer = Integer.Parse(m.Groups(1).Value) - 1
                If Integer.Parse(m.Groups(2).Value) Mod 180 = 90 AndAlso n < sizes.Count Then sizes(n) = New SizeF(sizes(n).Height, sizes(n).Width)
            Next
            If sizes.Count = 0 Then Throw New IOException("Not a readable PDF: " & Path.GetFileName(pdf))
            Return sizes
        End Function

        Friend Shared Function Quote(text As String) As String
            Return """" & text.Replace("""", "\""") & """"
        End Function

        ' Runs a program and returns what it printed to standard output; a program that outlasts timeoutMs is ended.
        Friend Shared Function Run(program As String, arguments As String, timeoutMs As Integer) As String
            Dim info As New ProcessStartInfo(program, arguments) With {
                .UseShellExecute = False, .CreateNoWindow = True,
                .RedirectStandardOutput = True, .RedirectStandardError = True}
            Using p As Process = Process.Start(info)
                Dim output = p.StandardOutput.ReadToEndAsync()
                Dim errors = p.StandardError.ReadToEndAsync()
                If Not p.WaitForExit(timeoutMs) Then
                    p.Kill()
                    Throw New TimeoutException(program & " did not finish in " & timeoutMs \ 1000 & " s")
                End If
                Return output.Result
            End Using
        End Function
    End Class
End Namespace
