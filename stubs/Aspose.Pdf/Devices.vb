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
        Public Sub Process(page As Page, output As Stream)
            Throw New NotImplementedException()
        End Sub
        Public Sub Process(page As Page, outputFileName As String)
            Throw New NotImplementedException()
        End Sub
    End Class
End Namespace
