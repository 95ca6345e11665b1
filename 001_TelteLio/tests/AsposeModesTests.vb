Imports System.Threading.Tasks

''' <summary>Modes 0, 1 and 2, which draw through Aspose.Imaging: shape cuts on transparent PNGs and the text cut-out layer.</summary>
' TelteLio and its caller talk through one Mono registry file (JaltaTo\Default), so the runs that use it take turns.
<Collection("JaltaTo registry")>
Public Class AsposeModesTests
    ''' <summary>Left half red, right half green.</summary>
    Private Shared Function MakePicture(folder As String) As String
        Dim file As String = Path.Combine(folder, "in.png")
        Using b As New Bitmap(300, 200), g As Graphics = Graphics.FromImage(b)
            g.Clear(Color.FromArgb(200, 30, 40))
            g.FillRectangle(New SolidBrush(Color.FromArgb(20, 180, 60)), 150, 0, 150, 200)
            b.Save(file, Imaging.ImageFormat.Png)
        End Using
        Return file
    End Function

    <Fact>
    Public Sub Mode0CutsACircleWithOpacity()
        Dim d As String = NewFolder(), pic As String = MakePicture(d), outFile As String = Path.Combine(d, "circle.png")
        Assert.Equal(0, Run("0", pic, outFile, "none.lic", "50", "20", "200", "150", "0", "128", "True", "True", "80", "0"))
        Using b As New Bitmap(outFile)
            Assert.Equal(New Size(200, 150), b.Size)
            ' The circle is 150 across at the left of the canvas; the crop starts at x 50, so x 120 is green.
            Assert.Equal(0, b.GetPixel(3, 3).A)
            Assert.Equal(0, b.GetPixel(170, 75).A)
            Dim red As Color = b.GetPixel(75, 75), green As Color = b.GetPixel(120, 75)
            Assert.InRange(red.A, 126, 130)
            Assert.InRange(red.R, 195, 205)
            Assert.InRange(green.G, 175, 185)
        End Using
    End Sub

    <Fact>
    Public Sub Mode0BatchCutsEachListedPictureAndWaitsForTheCaller()
        Dim d As String = NewFolder(), pic As String = MakePicture(d), list As String = Path.Combine(d, "list.txt")
        Dim out1 As String = Path.Combine(d, "b1.png"), out2 As String = Path.Combine(d, "b2.png")
        File.WriteAllText(list, pic & vbTab & out1 & vbTab & "0" & vbTab & "0" & vbTab & "100" & vbTab & "100" & vbTab & "0" & vbLf &
                                pic & vbTab & out2 & vbTab & "150" & vbTab & "50" & vbTab & "120" & vbTab & "80" & vbTab & "0" & vbLf)
        SaveSetting("JaltaTo", "Default", "CmdProg", "")
        Dim run0 As Task(Of Integer) = Task.Run(Function() Run("0", pic, Path.Combine(d, "x.png"), "none.lic", "1", list, "255", "True", "1", "10"))
        ' Plays the calling program: reads each progress entry and clears it so the batch goes on.
        Dim progress As New List(Of String)
        Do Until run0.Wait(100)
            Dim p As String = GetSetting("JaltaTo", "Default", "CmdProg", "")
            If p <> "" Then progress.Add(p) : SaveSetting("JaltaTo", "Default", "CmdProg", "")
        Loop
        Assert.Equal(0, run0.Result)
        Assert.Equal({"1/" & out1, "2/" & out2}, progress.ToArray())
        Using b As New Bitmap(out2)
            ' Shape code 1 keeps the oval as wide as the 120×80 crop.
            Assert.Equal(New Size(120, 80), b.Size)
            Assert.Equal(0, b.GetPixel(2, 2).A)
            Assert.Equal(Color.FromArgb(255, 20, 180, 60), b.GetPixel(100, 40))
        End Using
    End Sub

    <Fact>
    Public Sub Mode1RoundsTheCorners()
        Dim d As String = NewFolder(), pic As String = MakePicture(d), outFile As String = Path.Combine(d, "round.png")
        Assert.Equal(0, Run("1", pic, outFile, "none.lic", "50", "20", "200", "150", "255", "True", "80", "60"))
        Using b As New Bitmap(outFile)
            Assert.Equal(New Size(200, 150), b.Size)
            ' Radius 60 rounds each corner over 30 pixels: (5, 5) lies outside the arc, (10, 10) inside.
            Assert.Equal(0, b.GetPixel(5, 5).A)
            Assert.Equal(0, b.GetPixel(194, 144).A)
            Assert.Equal(Color.FromArgb(255, 200, 30, 40), b.GetPixel(10, 10))
            Assert.Equal(Color.FromArgb(255, 20, 180, 60), b.GetPixel(199, 75))
        End Using
    End Sub

    <Fact>
    Public Sub Mode2CutsTheTextOutOfAColouredLayer()
        Dim d As String = NewFolder(), pic As String = Path.Combine(d, "white.png"), outFile As String = Path.Combine(d, "text.png")
        Using b As New Bitmap(400, 200), g As Graphics = Graphics.FromImage(b)
            g.Clear(Color.White)
            b.Save(pic, Imaging.ImageFormat.Png)
        End Using
        Assert.Equal(0, Run("2", pic, outFile, "none.lic", "HOLE", "C059", "40", "20", "40", "300", "0",
                            "0", "0", "200", "160", "1", "0", "0", "0", "90", "1"))
        Using b As New Bitmap(outFile)
            ' Blue at alpha 160 over white.
            Dim layer As Color = b.GetPixel(5, 5)
            Assert.InRange(CInt(layer.R), 90, 98)
            Assert.InRange(CInt(layer.B), 220, 230)
            ' The white left in the hole spans about TextW from TextX, and only on the text's lines.
            Dim left As Integer = b.Width, right As Integer = 0, top As Integer = b.Height
            For y As Integer = 0 To b.Height - 1
                For x As Integer = 0 To b.Width - 1
                    If b.GetPixel(x, y).ToArgb() = Color.White.ToArgb() Then
                        left = Math.Min(left, x) : right = Math.Max(right, x) : top = Math.Min(top, y)
                    End If
                Next
            Next
            Assert.InRange(left, 20, 35)
            Assert.InRange(right - left, 260, 320)
            Assert.InRange(top, 40, 60)
        End Using
    End Sub
End Class
