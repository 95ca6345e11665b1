Imports GardaRa

Public Class ExifTextFileProcessTests
    Implements IDisposable
    Private ReadOnly Dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "garda-etfp-" & Guid.NewGuid().ToString("N"))).FullName

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Dir, True)
    End Sub

    Private Function F(name As String) As String
        Return Path.Combine(Dir, name)
    End Function

    ' Tags are set on a JPEG that has none (ModifyExifInfo), on one that has (GetSetExifTag), rewritten
    ' (ModifyPhotoProperties) and copied onto another photo (GetExifsAndSetExifFromSource); each step saves
    ' a JPEG, and the last one is read back tag by tag.
    <Fact>
    Public Sub ExifTagsAreWrittenRewrittenAndCopied()
        Dim tk As New EvsaRexToolKits()
        Using b As New Bitmap(32, 24)
            b.Save(F("plain.jpg"), Imaging.ImageFormat.Jpeg)
        End Using
        ' Values are written as the listing functions show them, in hex.
        Dim hex = Function(s As String) BitConverter.ToString(Text.Encoding.ASCII.GetBytes(s))
        tk.ModifyExifInfo(F("plain.jpg"), F("a.jpg"), "271" & vbTab & "2" & vbTab & "0" & vbTab & hex("Canon") & vbCrLf & "306" & vbTab & "2" & vbTab & "0" & vbTab & hex("2020:01:02 03:04:05"))
        tk.GetSetExifTag(F("a.jpg"), EvsaRexToolKits.EXIF_TAG.Model, 2, 0, "EOS", 80, Nothing, F("b.jpg"))
        Assert.True(tk.ModifyPhotoProperties(F("b.jpg"), "2021-05-06 07:08:09", "Sony", OutFile:=F("c.jpg")))
        tk.GetExifsAndSetExifFromSource(F("plain.jpg"), F("d.jpg"), F("c.jpg"))

        Dim tagType, tagLen As Integer, value As Object = Nothing
        tk.GetSetExifTag(F("d.jpg"), EvsaRexToolKits.EXIF_TAG.Make, tagType, tagLen, value)
        Assert.Equal({2, 4, "53-6F-6E-79"}, New Object() {tagType, tagLen, value})
        tk.GetSetExifTag(F("d.jpg"), EvsaRexToolKits.EXIF_TAG.Model, tagType, tagLen, value)
        Assert.Equal("45-4F-53", value)
        Assert.Contains("306" & vbTab & "2" & vbTab & "19" & vbTab & hex("2021:05:06 07:08:09"), tk.GetPhotsExifs(F("d.jpg")))
        ' The listing fed back gives the same tags; a picture with no tags at all takes one too.
        tk.ModifyExifInfo(F("plain.jpg"), F("e.jpg"), tk.GetPhotsExifs(F("d.jpg")))
        Assert.Contains("271" & vbTab & "2" & vbTab & "4" & vbTab & "53-6F-6E-79" & vbCrLf, tk.GetPhotsExifs(F("e.jpg")))
        Using b As New Bitmap(32, 24)
            b.Save(F("plain.bmp"), Imaging.ImageFormat.Bmp)
        End Using
        tk.GetSetExifTag(F("plain.bmp"), EvsaRexToolKits.EXIF_TAG.Model, 2, 0, "EOS", 80, Nothing, F("f.jpg"))
        tk.GetSetExifTag(F("f.jpg"), EvsaRexToolKits.EXIF_TAG.Model, tagType, tagLen, value)
        Assert.Equal("45-4F-53", value)
    End Sub

    ' A GB2312 (ANSI) text goes to UTF-16 and back byte for byte; its encoding is told by the mark.
    <Fact>
    Public Sub TextConvertsBetweenGb2312AndUnicode()
        Dim tk As New EvsaRexToolKits()
        Dim gb As Byte() = Text.Encoding.GetEncoding(936).GetBytes("中文测试 GardaRa" & vbCrLf)
        File.WriteAllBytes(F("gb.txt"), gb)
        Assert.Equal("中文测试 GardaRa" & vbCrLf, tk.ReadTxtFile(F("gb.txt")))
        Assert.True(tk.TxtCodeConverter(F("gb.txt"), "unicode", F("u16.txt")))
        Assert.Equal("Unicode", tk.GetTxtEncoding(F("u16.txt")))
        Assert.True(tk.TxtCodeConverter(F("u16.txt"), "gb2312", F("back.txt")))
        Assert.Equal(gb, File.ReadAllBytes(F("back.txt")))
        ' Too short for a mark: plain text. A write that fails with prompting on ends with False.
        File.WriteAllBytes(F("one.txt"), {&HFF})
        Assert.Equal("Ansi", tk.GetTxtEncoding(F("one.txt")))
        Assert.False(tk.TxtCodeConverter(F("gb.txt"), "utf8", "/dev/full", False))
        Assert.Equal(New Byte() {&HD6, &HD0}, tk.ConvertStrToByteArray("中"))
        Assert.Equal("中文 A", tk.WebStringToHanzi("\u4e2d\u6587 \u0041"))
    End Sub

    ' Files are listed by an extension list through subfolders; a copy takes the given times.
    <Fact>
    Public Sub FilesAreListedAndTheirTimesSet()
        Dim tk As New EvsaRexToolKits()
        Directory.CreateDirectory(F("sub"))
        For Each name In {"x.jpg", "y.PNG", "z.txt", "sub/q.jpg"}
            File.WriteAllText(F(name), name)
        Next
        Dim n As Integer
        Dim found As String() = tk.GetFiles(Dir, n, "jpg,png")
        Array.Sort(found)
        Assert.Equal({F("sub/q.jpg"), F("x.jpg"), F("y.PNG")}, found)
        Assert.Equal(3, n)
        Assert.Equal({F("sub")}, tk.GetFolders(Dir, n))

        Dim modified As New DateTime(2018, 1, 2, 3, 4, 5), accessed As New DateTime(2016, 6, 7, 8, 9, 10)
        Assert.True(tk.ModifyFileDateTime(F("z.txt"), F("copy.txt"), modified.ToString(), New DateTime(2017, 1, 1).ToString(), accessed.ToString()))
        Dim m As String = "", c As String = "", a As String = ""
        tk.GetFileDateTime(F("copy.txt"), m, c, a)
        Assert.Equal({modified.ToString(), accessed.ToString()}, {m, a})
        Assert.Equal("z.txt", File.ReadAllText(F("copy.txt")))
    End Sub

    ' A script's lines are read up to the one holding "ok", then one a call; a started script's PID is
    ' the one it reports itself, and the program it starts is found by its name; the system's word size is told.
    <Fact>
    Public Sub ProcessesAreStartedReadAndFound()
        Dim tk As New EvsaRexToolKits()
        File.WriteAllText(F("lines.sh"), "echo $$ > """ & F("pid.txt") & """" & vbLf & "echo start" & vbLf & "echo step" & vbLf & "echo all ok" & vbLf & "echo after" & vbLf & "sleep ""$1"" & echo $! > """ & F("sleep") & "$1.txt""" & vbLf & "wait" & vbLf)
        Assert.True(tk.RunExeCmdLine("/bin/sh", F("lines.sh") & " 1", False, True))
        Assert.Equal("all ok", tk.ProgInfos)
        Assert.Equal("after", tk.GetExeCmdLineOutputs())
        ' Standard error read, while the script first writes more to standard output than a pipe holds.
        File.WriteAllText(F("loud.sh"), "head -c 300000 /dev/zero | tr '\0' a" & vbLf & "echo done ok >&2" & vbLf)
        Assert.True(Threading.Tasks.Task.Run(Function() tk.RunExeCmdLine("/bin/sh", F("loud.sh"), True, True)).Wait(20000))
        Assert.Equal("done ok", tk.ProgInfos)

        Dim pid As Integer = tk.YCShellexecuteAndReturnPID("/bin/sh", F("lines.sh") & " 5")
        Dim t As Date = Now
        Do Until File.Exists(F("pid.txt")) AndAlso File.ReadAllText(F("pid.txt")).Trim() = pid.ToString() OrElse Now > t.AddSeconds(5)
            Threading.Thread.Sleep(50)
        Loop
        Assert.Equal(pid.ToString(), File.ReadAllText(F("pid.txt")).Trim())
        Do Until File.Exists(F("sleep5.txt")) AndAlso File.ReadAllText(F("sleep5.txt")).Trim() <> "" OrElse Now > t.AddSeconds(5)
            Threading.Thread.Sleep(50)
        Loop
        Dim sleeper As Integer = CInt(File.ReadAllText(F("sleep5.txt")))
        Assert.Contains(sleeper & vbTab, tk.GetExePID(0, "", "sleep"))
        Diagnostics.Process.GetProcessById(sleeper).Kill()
        Diagnostics.Process.GetProcessById(pid).Kill()

        Dim bits As Integer
        Assert.Equal(Environment.ProcessorCount, tk.GetCUPNumber(bits))
        Assert.Equal(If(Environment.Is64BitOperatingSystem, 64, 32), bits)
    End Sub
End Class
