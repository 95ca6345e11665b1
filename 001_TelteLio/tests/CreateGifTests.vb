Imports System.Drawing.Imaging
Imports System.Threading.Tasks

' Mode 4 fields: 4, GIF, canvas, delay ms, CR/LF file list, folder, extensions, IsVLD, NoTip, MultiImages, Suc.
' One class, so that the runs that use the registry value GifMake never overlap.
' TelteLio and its caller talk through one Mono registry file (JaltaTo\Default), so the runs that use it take turns.
<Collection("JaltaTo registry")>
Public Class CreateGifTests
    ''' <summary>
    ''' Fills a w×h bitmap with one colour and saves it as JPEG when the name ends in ".jpg",
    ''' otherwise as PNG. The path is returned so that calls can be joined straight into a file
    ''' list.
    ''' </summary>
    Private Shared Function Picture(file As String, w As Integer, h As Integer, c As Color) As String
        Using b As New Bitmap(w, h), g As Graphics = Graphics.FromImage(b)
            g.Clear(c)
            b.Save(file, If(file.EndsWith(".jpg"), ImageFormat.Jpeg, ImageFormat.Png))
        End Using
        Return file
    End Function

    ''' <summary>The GIF's frames as bitmaps, and the first frame's delay in hundredths of a second.</summary>
    Private Shared Function ReadGif(file As String, ByRef delay As Integer) As Bitmap()
        Using im As Image = Image.FromFile(file)
            ' Property tag &H5100 is the GIF frame delay list, one 4-byte value per frame in
            ' hundredths of a second; only the first frame's value is read.
            delay = BitConverter.ToInt32(im.GetPropertyItem(&H5100).Value, 0)
            ' The upper bound is the frame count minus one, so the array holds one slot per frame.
            Dim frames(im.GetFrameCount(FrameDimension.Time) - 1) As Bitmap
            For i As Integer = 0 To frames.Length - 1
                im.SelectActiveFrame(FrameDimension.Time, i)
                ' New Bitmap draws the active frame into its own bitmap, so the frames stay usable
                ' after im is disposed.
                frames(i) = New Bitmap(im)
            Next
            Return frames
        End Using
    End Function

    Private Shared Sub Near(expected As Color, actual As Color, Optional tolerance As Integer = 8)
        ' Only R, G and B are compared, each within the tolerance; alpha is ignored. With the
        ' default 8, a red of 250 still matches 255.
        Assert.True(Math.Abs(CInt(expected.R) - actual.R) <= tolerance AndAlso Math.Abs(CInt(expected.G) - actual.G) <= tolerance AndAlso
                    Math.Abs(CInt(expected.B) - actual.B) <= tolerance, expected.ToString() & " <> " & actual.ToString())
    End Sub

    ''' <summary>Three frames of different sizes become 200×200 frames, the smaller ones centred on the canvas.</summary>
    Private Shared Sub AssertThreeFramesOnCanvas(gif As String, delay As Integer)
        ' The yellow checks land in the canvas border around the smaller pictures. A 200×150 frame
        ' leaves (200 − 150) / 2 = 25 rows above it, so y 10 is yellow; 160 wide leaves 20 columns
        ' and 120 wide leaves 40, so x 10 is yellow.
        Dim d As Integer, frames() As Bitmap = ReadGif(gif, d)
        Assert.Equal(3, frames.Length)
        Assert.Equal(delay, d)
        For Each f As Bitmap In frames
            Assert.Equal(New Size(200, 200), f.Size)
        Next
        Near(Color.Red, frames(0).GetPixel(100, 100))
        Near(Color.Yellow, frames(0).GetPixel(100, 10))
        Near(Color.Lime, frames(1).GetPixel(100, 100))
        Near(Color.Yellow, frames(1).GetPixel(10, 100))
        Near(Color.Blue, frames(2).GetPixel(100, 100))
        Near(Color.Yellow, frames(2).GetPixel(10, 100))
    End Sub

    <Fact>
    Public Sub Mode4MakesOneFramePerListedPictureOnTheCanvas()
        Dim d As String = NewFolder(), gif As String = Path.Combine(d, "list.gif")
        Dim canvas As String = Picture(Path.Combine(d, "canvas.png"), 300, 300, Color.Yellow)
        Dim list As String = Picture(Path.Combine(d, "a.png"), 200, 150, Color.Red) & ControlChars.CrLf &
            Picture(Path.Combine(d, "b.png"), 160, 120, Color.Lime) & ControlChars.CrLf &
            Picture(Path.Combine(d, "c.jpg"), 120, 200, Color.Blue)
        ' With an empty folder and extension list the CR/LF list supplies the frames; 300 ms
        ' should come back as a delay of 30.
        Assert.Equal(0, Run("4", gif, canvas, "300", list, "", "", "0", "1", "0", "0"))
        AssertThreeFramesOnCanvas(gif, 30)
    End Sub

    <Fact>
    Public Sub Mode4MakesTheFolderPicturesFramesInNameOrder()
        Dim d As String = NewFolder(), gif As String = Path.Combine(d, "folder.gif"), fold As String = Path.Combine(d, "pics")
        Directory.CreateDirectory(fold)
        Dim canvas As String = Picture(Path.Combine(d, "canvas.png"), 300, 300, Color.Yellow)
        Picture(Path.Combine(fold, "2.png"), 160, 120, Color.Lime)
        Picture(Path.Combine(fold, "3.jpg"), 120, 200, Color.Blue)
        Picture(Path.Combine(fold, "1.png"), 200, 150, Color.Red)
        File.WriteAllText(Path.Combine(fold, "notes.txt"), "not a picture")
        ' The files are written as 2, 3, 1, but name order gives red, lime, blue as the shared
        ' check expects; notes.txt is left out by the extension list, and 1000 ms becomes 100.
        Assert.Equal(0, Run("4", gif, canvas, "1000", "", fold, "png,jpg", "0", "1", "0", "0"))
        AssertThreeFramesOnCanvas(gif, 100)
        ' One extension without a dot takes the folder's files that have it.
        Assert.Equal(0, Run("4", gif, canvas, "1000", "", fold, "png", "0", "1", "0", "0"))
        ' Only 1.png and 2.png carry "png", so the GIF holds two frames.
        Assert.Equal(2, ReadGif(gif, 0).Length)
        ' A list that no file matches ends the run as one extension does.
        Assert.Equal(0, Run("4", Path.Combine(d, "none.gif"), canvas, "1000", "", fold, "bmp,gif", "0", "1", "0", "0"))
        ' Said holds the standard output of the last run, the one whose extensions matched no
        ' file.
        Assert.Contains("Ok!", Said)
    End Sub

    ''' <summary>A picture of many more than 256 colours.</summary>
    Private Shared Function Gradient(file As String, turn As Boolean) As String
        ' Each pixel gets a colour set by its x and y in steps of 2, so all 16384 pixels differ;
        ' turn swaps which channel follows which axis.
        Using b As New Bitmap(128, 128)
            For y As Integer = 0 To 127
                For x As Integer = 0 To 127
                    b.SetPixel(x, y, If(turn, Color.FromArgb(y * 2, 128, x * 2), Color.FromArgb(x * 2, y * 2, 255 - x * 2)))
                Next
            Next
            b.Save(file, ImageFormat.Png)
        End Using
        Return file
    End Function

    ''' <summary>
    ''' Polls the registry value every 100 ms for up to 60 seconds, then asserts the answer so a
    ''' timeout fails the test.
    ''' </summary>
    Private Shared Sub WaitForGifMake(answer As String)
        Dim until As Date = Now.AddSeconds(60)
        Do While GetSetting("JaltaTo", "Default", "GifMake") <> answer And Now < until
            Threading.Thread.Sleep(100)
        Loop
        Assert.Equal(answer, GetSetting("JaltaTo", "Default", "GifMake"))
    End Sub

    <Fact>
    Public Sub Mode4TakesFramesThroughGifMakeAndEncodesThemAsALoopingGif()
        Dim d As String = NewFolder(), gif As String = Path.Combine(d, "frames.gif")
        Dim canvas As String = Picture(Path.Combine(d, "canvas.png"), 300, 300, Color.Yellow)
        Dim a As String = Gradient(Path.Combine(d, "a.png"), False), b As String = Gradient(Path.Combine(d, "b.png"), True)
        ' The value is cleared first, so the run cannot pick up a path left by an earlier test.
        SaveSetting("JaltaTo", "Default", "GifMake", "")
        ' MultiImages 1 with extension "*" makes the run take its frames through GifMake, so it
        ' runs on another task while this thread feeds it.
        Dim telte As Task(Of Integer) = Task.Run(Function() Run("4", gif, canvas, "200", "", "", "*", "0", "1", "1", "0"))
        ' The test writes a frame path and waits for "ok"; a path prefixed with "over" is the last
        ' frame and is answered with "over".
        SaveSetting("JaltaTo", "Default", "GifMake", a)
        WaitForGifMake("ok")
        SaveSetting("JaltaTo", "Default", "GifMake", "over" & b)
        WaitForGifMake("over")
        Assert.Equal(0, telte.Result)

        Dim bytes() As Byte = File.ReadAllBytes(gif)
        Assert.Equal("GIF89a", Text.Encoding.ASCII.GetString(bytes, 0, 6))
        ' The NETSCAPE2.0 block carries the loop count that mode 4 asks for: 9999.
        Dim loopAt As Integer = Text.Encoding.ASCII.GetString(bytes).IndexOf("NETSCAPE2.0")
        Assert.True(loopAt > 0)
        ' After the 11-byte identifier come a sub-block size byte and a sub-block id byte, so the
        ' little-endian loop count starts at offset 11 + 2 = 13.
        Assert.Equal(9999, BitConverter.ToUInt16(bytes, loopAt + 13))
        Dim delay As Integer, frames() As Bitmap = ReadGif(gif, delay)
        Assert.Equal(2, frames.Length)
        ' 200 ms is stored as 20 hundredths.
        Assert.Equal(20, delay)
        Using pa As New Bitmap(a), pb As New Bitmap(b)
            ' i runs 4, 19, … 124 along the diagonal (i, 127 − i). The tolerance of 32 allows for
            ' the colour loss when more than 256 colours are reduced to a GIF palette.
            For i As Integer = 4 To 124 Step 15
                Near(pa.GetPixel(i, 127 - i), frames(0).GetPixel(i, 127 - i), 32)
                Near(pb.GetPixel(i, 127 - i), frames(1).GetPixel(i, 127 - i), 32)
            Next
        End Using
    End Sub
End Class
