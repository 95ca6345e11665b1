' Stand-in for Convert.exe (an ImageMagick-style converter that can't be had): hands its arguments on to Debian's ImageMagick convert.
Imports System.Diagnostics
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

Friend Module ConvertProgram
    ''' <summary>Runs "convert" with the same arguments and returns its exit code. Debian's ImageMagick may not
    ''' write PDF (its security policy), so for a .pdf output convert writes the pictures as PNG and each becomes
    ''' a page of the picture's size (a pixel to a point), written by PDFsharp.</summary>
    Function Main(args As String()) As Integer
        If args.Length < 2 OrElse Not args(args.Length - 1).EndsWith(".pdf", StringComparison.OrdinalIgnoreCase) Then Return Run(args)
        Dim dir As String = Path.Combine(Path.GetTempPath(), "convert-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Try
            Dim pictures As String() = CType(args.Clone(), String())
            pictures(pictures.Length - 1) = "PNG32:" & Path.Combine(dir, "page-%04d.png")
            Dim code As Integer = Run(pictures)
            If code <> 0 Then Return code
            Using pdf As New PdfDocument()
                For Each png As String In Directory.GetFiles(dir, "page-*.png").OrderBy(Function(f) f)
                    Using picture As XImage = XImage.FromFile(png)
                        Dim page As PdfPage = pdf.AddPage()
                        page.Width = XUnit.FromPoint(picture.PixelWidth)
                        page.Height = XUnit.FromPoint(picture.PixelHeight)
                        Using g As XGraphics = XGraphics.FromPdfPage(page)
                            g.DrawImage(picture, 0, 0, picture.PixelWidth, picture.PixelHeight)
                        End Using
                    End Using
                Next
                pdf.Save(args(args.Length - 1))
            End Using
            Return 0
        Finally
            Directory.Delete(dir, True)
        End Try
    End Function

    Private Function Run(args As String()) As Integer
        Dim info As New ProcessStartInfo("convert", String.Join(" ", args.Select(Function(a) """" & a.Replace("\", "\\").Replace("""", "\""") & """"))) With {
            .UseShellExecute = False}
        Using p As Process = Process.Start(info)
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function
End Module
