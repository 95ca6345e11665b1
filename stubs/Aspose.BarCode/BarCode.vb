' Stand-in for Aspose.BarCode (a paid library that can't be had): only the types and members the parts call; reading hands on to ZXing.Net.
Namespace Global.Aspose.BarCode
    Partial Public Class License
        ''' <summary>No licence is accepted: this always refuses.</summary>
        Public Sub SetLicense(licenseName As String)
            Throw New InvalidOperationException("Aspose.BarCode licence refused: " & licenseName)
        End Sub
    End Class
End Namespace

Namespace Global.Aspose.BarCode.BarCodeRecognition
    Public Enum DecodeType
        QR
    End Enum

    Partial Public Class QualitySettings
        ''' <summary>Tries hardest to find every code in the image.</summary>
        Public Shared ReadOnly Property MaxBarCodes As QualitySettings
            Get
                Return New QualitySettings With {.TryHarder = True}
            End Get
        End Property

        Friend Property TryHarder As Boolean
    End Class

    Partial Public Class BarCodeResult
        Public Property CodeText As String
    End Class

    Partial Public Class BarCodeReader
        Private ReadOnly fileName As String

        Public Property QualitySettings As QualitySettings = New QualitySettings()

        Public Sub New(fileName As String, decodeType As DecodeType)
            Me.fileName = fileName
        End Sub

        ''' <summary>Finds the codes in the file, each with its text.</summary>
        Public Function ReadBarCodes() As BarCodeResult()
            Dim reader As New ZXing.BarcodeReader()
            reader.Options.PossibleFormats = New List(Of ZXing.BarcodeFormat) From {ZXing.BarcodeFormat.QR_CODE}
            reader.Options.TryHarder = QualitySettings.TryHarder
            Dim found As ZXing.Result()
            Using image As New System.Drawing.Bitmap(fileName)
                found = reader.DecodeMultiple(image)
            End Using
            If found Is Nothing Then Return New BarCodeResult() {}
            Return found.Select(Function(r) New BarCodeResult With {.CodeText = r.Text}).ToArray()
        End Function
    End Class
End Namespace
