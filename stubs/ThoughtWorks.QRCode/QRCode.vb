' Stand-in for ThoughtWorks.QRCode (an outside QR code library that is not served): only the members the parts call.
Imports System.Drawing
Imports System.Text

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
            Throw New NotImplementedException()
        End Function
    End Class

    Partial Public Class QRCodeDecoder
        ''' <summary>Reads the QR code in the image and returns its bytes decoded with the given encoding.</summary>
        Public Function decode(qrCodeImage As Data.QRCodeBitmapImage, encoding As Encoding) As String
            Throw New NotImplementedException()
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
