Public Class ReadTxtFileTests
    ' ReadTxtFile reads a text file whole, in the encoding its byte-order mark names (here UTF-16).
    <Fact>
    Public Sub ReadsUtf16TextByItsMark()
        Dim f As String = Path.GetTempFileName()
        File.WriteAllText(f, "你好, GardaRa" & vbLf, System.Text.Encoding.Unicode)
        Assert.Equal("你好, GardaRa" & vbLf, New GardaRa.EvsaRexToolKits().ReadTxtFile(f))
        File.Delete(f)
    End Sub
End Class
