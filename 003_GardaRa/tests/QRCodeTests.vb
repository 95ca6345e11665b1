Public Class QRCodeTests
    ' GenerateRecognizeQRCode saves the text as a QR picture, then reads that picture back to the same text.
    <Fact>
    Public Sub EncodesChineseTextToAPngThatDecodesBack()
        Dim png As String = Path.GetTempFileName() & ".png", text As String = "二维码测试：你好，世界！ QR 123"
        Dim tk As New GardaRa.EvsaRexToolKits()
        tk.GenerateRecognizeQRCode(text, SaveQRAsFile:=png)
        Assert.Equal(text, tk.GenerateRecognizeQRCode("", QRImageFile:=png))
        File.Delete(png)
    End Sub
End Class
