Imports System.IO

Partial Public Class EvsaRexToolKits

    ' GDI+ on Windows writes an image's property items into the JPEG it saves; libgdiplus (Mono) drops
    ' them. This puts them back into the saved file as an Exif APP1 segment: a TIFF block with IFD0 and,
    ' through their pointer tags, the Exif IFD and the GPS IFD (tags 0-31). Pointer and thumbnail tags
    ' are rebuilt or left out; each tag's count comes from the bytes of its value. Its byte order is the
    ' values' own: Intel as GDI+ gives them, Motorola where libgdiplus hands on a Motorola file's bytes
    ' (seen in a SHORT orientation, resolution unit or YCbCr positioning with its high byte first).
    Private Shared Sub WriteJpegExif(ByVal Items As Imaging.PropertyItem(), ByVal JpegFile As String)
        Dim jpg As Byte() = File.ReadAllBytes(JpegFile)
        If Items Is Nothing OrElse Items.Length = 0 OrElse jpg.Length < 4 OrElse jpg(0) <> &HFF OrElse jpg(1) <> &HD8 Then Exit Sub
        Dim TypeSize As Integer() = {1, 1, 1, 2, 4, 8, 1, 1, 2, 4, 8, 4, 8}
        Dim mm As Boolean = Items.Any(Function(p) (p.Id = &H112 Or p.Id = &H128 Or p.Id = &H213) AndAlso p.Type = 3 AndAlso p.Value IsNot Nothing AndAlso p.Value.Length >= 2 AndAlso p.Value(0) = 0 AndAlso p.Value(1) <> 0)
        Dim Num As Func(Of Integer, Integer, Byte()) = Function(n, size)
                                                          Dim b As Byte() = BitConverter.GetBytes(n).Take(size).ToArray()
                                                          If mm Then Array.Reverse(b)
                                                          Return b
                                                      End Function
        Dim ifd(2) As SortedList(Of Integer, KeyValuePair(Of Short, Byte())) ' IFD0, Exif IFD, GPS IFD
        For k As Integer = 0 To 2
            ifd(k) = New SortedList(Of Integer, KeyValuePair(Of Short, Byte()))
        Next
        For Each p As Imaging.PropertyItem In Items
            Dim id As Integer = p.Id And &HFFFF
            If id = &H8769 Or id = &H8825 Or id = &HA005 Or id = &H201 Or id = &H202 Or (id >= &H5000 And id < &H6000) Or p.Type < 1 Or p.Type > 12 Or p.Value Is Nothing Then Continue For
            Dim k As Integer = If(id < 32, 2, If(id = &H829A Or id = &H829D Or (id >= &H8822 And id < &H8900) Or (id >= &H9000 And id < &HB000), 1, 0))
            If Not ifd(k).ContainsKey(id) Then ifd(k).Add(id, New KeyValuePair(Of Short, Byte())(p.Type, p.Value))
        Next
        If ifd(1).Count > 0 Then ifd(0)(&H8769) = New KeyValuePair(Of Short, Byte())(4, New Byte(3) {})
        If ifd(2).Count > 0 Then ifd(0)(&H8825) = New KeyValuePair(Of Short, Byte())(4, New Byte(3) {})
        Dim at(3) As Integer
        at(0) = 8
        For k As Integer = 0 To 2
            at(k + 1) = at(k) + If(ifd(k).Count = 0, 0, 6 + 12 * ifd(k).Count + ifd(k).Values.Sum(Function(e) If(e.Value.Length > 4, e.Value.Length + e.Value.Length Mod 2, 0)))
        Next
        If ifd(1).Count > 0 Then ifd(0)(&H8769) = New KeyValuePair(Of Short, Byte())(4, Num(at(1), 4))
        If ifd(2).Count > 0 Then ifd(0)(&H8825) = New KeyValuePair(Of Short, Byte())(4, Num(at(2), 4))

        Dim ms As New MemoryStream, w As New BinaryWriter(ms)
        w.Write(New Byte() {&HFF, &HE1, 0, 0, &H45, &H78, &H69, &H66, 0, 0, If(mm, &H4D, &H49), If(mm, &H4D, &H49)})
        w.Write(Num(42, 2))
        w.Write(Num(8, 4))
        For k As Integer = 0 To 2
            If ifd(k).Count = 0 Then Continue For
            Dim data As Integer = at(k) + 6 + 12 * ifd(k).Count
            w.Write(Num(ifd(k).Count, 2))
            For Each e In ifd(k)
                Dim v As Byte() = e.Value.Value
                w.Write(Num(e.Key, 2))
                w.Write(Num(e.Value.Key, 2))
                w.Write(Num(v.Length \ TypeSize(e.Value.Key), 4))
                If v.Length > 4 Then
                    w.Write(Num(data, 4))
                    data += v.Length + v.Length Mod 2
                Else
                    w.Write(v)
                    w.Write(New Byte(3 - v.Length) {})
                End If
            Next
            w.Write(Num(0, 4))
            For Each e In ifd(k)
                If e.Value.Value.Length > 4 Then w.Write(e.Value.Value) : w.Write(New Byte(e.Value.Value.Length Mod 2 - 1) {})
            Next
        Next
        Dim app1 As Byte() = ms.ToArray()
        If app1.Length > &HFFFF Then Exit Sub
        app1(2) = (app1.Length - 2) \ 256
        app1(3) = (app1.Length - 2) Mod 256

        ' The segment goes after SOI and a JFIF APP0; an Exif APP1 already there is replaced.
        Dim pos As Integer = 2
        If jpg(3) = &HE0 Then pos += 2 + jpg(4) * 256 + jpg(5)
        Dim rest As Integer = pos
        If jpg(rest + 1) = &HE1 AndAlso jpg(rest + 4) = &H45 AndAlso jpg(rest + 5) = &H78 Then rest += 2 + jpg(rest + 2) * 256 + jpg(rest + 3)
        Using fs As New FileStream(JpegFile, FileMode.Create, FileAccess.Write)
            fs.Write(jpg, 0, pos)
            fs.Write(app1, 0, app1.Length)
            fs.Write(jpg, rest, jpg.Length - rest)
        End Using
    End Sub

    ' libgdiplus writes no resolution into a JPEG or PNG. This puts it in: the JFIF density of a JPEG's APP0, in
    ' dots per inch, or a pHYs chunk after a PNG's IHDR, in pixels per metre.
    Private Shared Sub WriteImageDpi(ByVal ImageFile As String, ByVal XDPI As Integer, ByVal YDPI As Integer)
        Dim b As Byte() = File.ReadAllBytes(ImageFile)
        If b.Length > 17 AndAlso b(0) = &HFF AndAlso b(1) = &HD8 AndAlso b(3) = &HE0 AndAlso b(6) = &H4A Then
            b(13) = 1 : b(14) = XDPI \ 256 : b(15) = XDPI Mod 256 : b(16) = YDPI \ 256 : b(17) = YDPI Mod 256
            File.WriteAllBytes(ImageFile, b)
        ElseIf b.Length > 33 AndAlso b(1) = &H50 AndAlso b(2) = &H4E AndAlso b(3) = &H47 Then
            Dim chunk As New List(Of Byte)(Text.Encoding.ASCII.GetBytes("pHYs"))
            For Each v As Integer In {CInt(Math.Round(XDPI / 0.0254)), CInt(Math.Round(YDPI / 0.0254))}
                chunk.AddRange(BitConverter.GetBytes(v).Reverse())
            Next
            chunk.Add(1)
            Dim crc As UInteger = &HFFFFFFFFUI ' the PNG chunk's CRC-32, over its type and data
            For Each c As Byte In chunk
                crc = crc Xor c
                For k As Integer = 1 To 8
                    crc = If((crc And 1UI) <> 0, (crc >> 1) Xor &HEDB88320UI, crc >> 1)
                Next
            Next
            Using fs As New FileStream(ImageFile, FileMode.Create, FileAccess.Write)
                fs.Write(b, 0, 33)
                fs.Write({0, 0, 0, 9}, 0, 4)
                fs.Write(chunk.ToArray(), 0, chunk.Count)
                fs.Write(BitConverter.GetBytes(Not crc).Reverse().ToArray(), 0, 4)
                fs.Write(b, 33, b.Length - 33)
            End Using
        End If
    End Sub
End Class
