' Stand-in for Gif.Components.AnimatedGifEncoder (an outside GIF encoder that is not served): only the members the parts call.
Namespace Global.Gif.Components
    Public Class AnimatedGifEncoder
        Public Function Start(file As String) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Sub SetDelay(ms As Integer)
            Throw New NotImplementedException()
        End Sub
        Public Sub SetRepeat(iter As Integer)
            Throw New NotImplementedException()
        End Sub
        Public Sub SetQuality(quality As Integer)
            Throw New NotImplementedException()
        End Sub
        Public Sub SetTransparent(c As System.Drawing.Color)
            Throw New NotImplementedException()
        End Sub
        Public Function AddFrame(im As System.Drawing.Image) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Function Finish() As Boolean
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
