' Stand-in for Aspose.Pdf (a paid library that can't be had): page rendering, handed on to poppler-utils' pdftoppm.
Namespace Global.Aspose.Pdf.Devices
    Public Enum CompressionType
        LZW
        CCITT4
        CCITT3
        RLE
        None
    End Enum

    Partial Public Class Resolution
        Public Sub New(value As Integer)
            Me.New(value, value)
        End Sub
        Public Sub New(valueX As Integer, valueY As Integer)
            X = valueX : Y = valueY
        End Sub
        Public Property X As Integer
        Public Property Y As Integer
    End Class

    Partial Public Class JpegDevice
        Public Sub New(width As Integer, height As Integer, resolution As Resolution, quality As Integer)
            Me.Width = width : Me.Height = height : Me.Resolution = resolution : Me.Quality = quality
        End Sub
        Public Property Width As Integer
        Public Property Height As Integer
        Public Property Resolution As Resolution
        Public Property Quality As Integer
        ''' <summary>Writes the page (its crop box) as a Width x Height JPEG of the given quality.</summary>
        Public Sub Process(page As Page, output As Stream)
            Dim options As String = "-jpeg -jpegopt quality=" & Math.Max(0, Math.Min(100, Quality)) & " -rx " & Resolution.X & " -ry " & Resolution.Y
            ' pdftoppm scales the page as shown, turned by its rotation; the picture is still Width x Height.
            Dim turned As Boolean = page.Rotate = Rotation.on90 OrElse page.Rotate = Rotation.on270
            If Width > 0 AndAlso Height > 0 Then options &= " -scale-to-x " & If(turned, Height, Width) & " -scale-to-y " & If(turned, Width, Height)
            Dim picture As Byte() = RenderPage(page.Doc.Snapshot(), page.Index + 1, options)
            output.Write(picture, 0, picture.Length)
        End Sub
        Public Sub Process(page As Page, outputFileName As String)
            Using fs As New FileStream(outputFileName, FileMode.Create)
                Process(page, fs)
            End Using
        End Sub
    End Class
End Namespace
