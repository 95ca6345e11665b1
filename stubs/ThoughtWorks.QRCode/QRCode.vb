' Stand-in for ThoughtWorks.QRCode (an outside QR code library that is not served): only the members the parts call, handing on to ZXing.Net.
Imports System.Drawing
Imports System.Text
Imports ZXing
Imports ZXing.QrCode
Imports ZXing.QrCode.Internal

Namespace Global.ThoughtWorks.QRCode.Codec
    Partial Public Class QRCodeEncoder
        Public Enum ERROR_CORRECTION
            L
            M
            Q
            H
        End Enum

        Public Enum ENCODE_MODE
            [BYTE]
        End Enum

        Public Property QRCodeEncodeMode As ENCODE_MODE = ENCODE_MODE.[BYTE]
        ''' <summary>Size of one module in pixels.</summary>
        Public Property QRCodeScale As Integer = 4
        ''' <summary>0 picks the smallest version that holds the text; 1 to 40 fixes it.</summary>
        Public Property QRCodeVersion As Integer = 0
        Public Property QRCodeErrorCorrect As ERROR_CORRECTION = ERROR_CORRECTION.M
        Public Property QRCodeForegroundColor As Color = Color.Black
        Public Property QRCodeBackgroundColor As Color = Color.White

        ''' <summary>Draws the bytes of content in the given encoding as a QR code.</summary>
        Public Function Encode(content As String, encoding As Encoding) As Bitmap
            Dim options As New QrCodeEncodingOptions With {
                .CharacterSet = encoding.WebName,
                .DisableECI = True,
                .ErrorCorrection = ToLevel(QRCodeErrorCorrect)}
            If QRCodeVersion > 0 Then options.QrVersion = QRCodeVersion
            ' With no size asked for, each module of the matrix (quiet zone included) is one pixel.
            Dim matrix = New BarcodeWriterGeneric With {.Format = BarcodeFormat.QR_CODE, .Options = options}.Encode(content)
            options.Width = matrix.Width * QRCodeScale
            options.Height = matrix.Height * QRCodeScale
            Dim renderer As New Rendering.BitmapRenderer With {
                .Foreground = QRCodeForegroundColor,
                .Background = QRCodeBackgroundColor}
            Return renderer.Render(matrix, BarcodeFormat.QR_CODE, content, options)
        End Function

        Private Shared Function ToLevel(level As ERROR_CORRECTION) As ErrorCorrectionLevel
            Select Case level
                Case ERROR_CORRECTION.L : Return ErrorCorrectionLevel.L
                Case ERROR_CORRECTION.Q : Return ErrorCorrectionLevel.Q
                Case ERROR_CORRECTION.H : Return ErrorCorrectionLevel.H
                Case Else : Return ErrorCorrectionLevel.M
            End Select
        End Function
    End Class

    Partial Public Class QRCodeDecoder
        ''' <summary>Reads the QR code in the image and returns its bytes decoded with the given encoding.</summary>
        Public Function decode(qrCodeImage As Data.QRCodeBitmapImage, encoding As Encoding) As String
            Dim reader As New BarcodeReader()
            reader.Options.PossibleFormats = New List(Of BarcodeFormat) From {BarcodeFormat.QR_CODE}
            reader.Options.TryHarder = True
            ' Byte segments without their own ECI mark are read in the given encoding.
            reader.Options.CharacterSet = encoding.WebName
            Dim result = reader.Decode(qrCodeImage.Image)
            If result Is Nothing Then Throw New InvalidOperationException("No QR code found in the image.")
            Return result.Text
        End Function
    End Class
End Namespace

Namespace Global.ThoughtWorks.QRCode.Codec.Data
    Partial Public Class QRCodeBitmapImage
        Public ReadOnly Property Image As Bitmap

        Public Sub New(image As Bitmap)
            Me.Image = image
        End Sub
    End Class
End Namespace
