' Stand-in for Aspose.PSD: a plain .psd reader and writer of the flat composite only (no NuGet package served here writes PSD).
' It writes version 1, RGB + alpha or Grayscale + alpha, 8, 16 or 32 (float) bits a channel, raw, with no colour-mode data, no
' image resources and no layer section; it reads the composite (raw or PackBits) of RGB or Grayscale files of 8, 16 or 32 bits.
Namespace Global.Aspose.PSD
    Friend Module PsdFile
        Friend Function IsPsd(bytes As Byte()) As Boolean
            Return bytes.Length > 26 AndAlso bytes(0) = AscW("8"c) AndAlso bytes(1) = AscW("B"c) AndAlso bytes(2) = AscW("P"c) AndAlso bytes(3) = AscW("S"c)
        End Function

        Friend Sub Write(argb As Integer(), width As Integer, height As Integer, filePath As String, mode As FileFormats.Psd.ColorModes, bits As Integer)
            ' Aspose.PSD also saves CMYK and Indexed files, but in this stub any mode other than
            ' RGB or Grayscale throws.
            If mode <> FileFormats.Psd.ColorModes.Rgb AndAlso mode <> FileFormats.Psd.ColorModes.Grayscale Then
                Throw New NotSupportedException("The PSD stand-in writes RGB or Grayscale, not " & mode.ToString() & ".")
            End If
            If bits <> 8 AndAlso bits <> 16 AndAlso bits <> 32 Then Throw New ArgumentException("A PSD channel holds 8, 16 or 32 bits, not " & bits & ".")
            Dim grey As Boolean = mode = FileFormats.Psd.ColorModes.Grayscale
            ' Channel planes in file order: the colour channels, then alpha (its shift is 24).
            Dim shifts As Integer() = If(grey, {-1, 24}, {16, 8, 0, 24})
            Using s As New BufferedStream(File.Create(filePath))
                s.Write({AscW("8"c), AscW("B"c), AscW("P"c), AscW("S"c), 0, 1, 0, 0, 0, 0, 0, 0}.Select(Function(v) CByte(v)).ToArray(), 0, 12)
                Big(s, shifts.Length, 2) : Big(s, height, 4) : Big(s, width, 4) : Big(s, bits, 2) : Big(s, mode, 2)
                Big(s, 0, 4) : Big(s, 0, 4) : Big(s, 0, 4) : Big(s, 0, 2)
                For Each shift As Integer In shifts
                    For Each p As Integer In argb
                        Dim v As Integer = If(shift < 0, Pixels.Luma(p), (p >> shift) And 255)
                        If bits = 8 Then
                            s.WriteByte(CByte(v))
                        ElseIf bits = 16 Then
                            Big(s, v * 257, 2)
                        Else
                            Dim f As Byte() = BitConverter.GetBytes(CSng(v / 255.0))
                            If BitConverter.IsLittleEndian Then Array.Reverse(f)
                            s.Write(f, 0, 4)
                        End If
                    Next
                Next
            End Using
        End Sub

        Private Sub Big(s As Stream, value As Integer, size As Integer)
            For k As Integer = size - 1 To 0 Step -1
                s.WriteByte(CByte((value >> (8 * k)) And 255))
            Next
        End Sub

        ''' <summary>The composite as 32-bit ARGB values, row by row; opaque where the file has no alpha channel.</summary>
        Friend Function Read(bytes As Byte(), ByRef width As Integer, ByRef height As Integer) As Integer()
            Dim pos As Integer = 12
            Dim channels As Integer = Num(bytes, pos, 2)
            height = Num(bytes, pos, 4) : width = Num(bytes, pos, 4)
            Dim bits As Integer = Num(bytes, pos, 2), mode As Integer = Num(bytes, pos, 2)
            ' CMYK, Lab, Indexed and Bitmap files are refused here, whereas Aspose.PSD opens those
            ' colour modes.
            If mode <> FileFormats.Psd.ColorModes.Rgb AndAlso mode <> FileFormats.Psd.ColorModes.Grayscale OrElse (bits <> 8 AndAlso bits <> 16 AndAlso bits <> 32) Then
                Throw New NotSupportedException("The PSD stand-in reads RGB or Grayscale of 8, 16 or 32 bits, not mode " & mode & " of " & bits & " bits.")
            End If
            For section As Integer = 1 To 3
                Dim length As Integer = Num(bytes, pos, 4)
                pos += length
            Next
            Dim compression As Integer = Num(bytes, pos, 2)
            Dim size As Integer = bits \ 8, planeBytes As Integer = width * height * size
            Dim planes(channels - 1)() As Byte
            If compression = 0 Then
                For c As Integer = 0 To channels - 1
                    planes(c) = New Byte(planeBytes - 1) {}
                    Array.Copy(bytes, pos + c * planeBytes, planes(c), 0, planeBytes)
                Next
            ElseIf compression = 1 Then
                ' PackBits: a count of bytes for every row of every channel, then the rows.
                Dim counts As Integer = pos
                pos += channels * height * 2
                For c As Integer = 0 To channels - 1
                    planes(c) = New Byte(planeBytes - 1) {}
                    Dim o As Integer = 0
                    For r As Integer = 0 To height - 1
                        Dim rowEnd As Integer = pos + Num(bytes, counts, 2)
                        Do While pos < rowEnd
                            Dim n As Integer = bytes(pos)
                            If n > 127 Then n -= 256
                            pos += 1
                            If n >= 0 Then
                                Array.Copy(bytes, pos, planes(c), o, n + 1) : o += n + 1 : pos += n + 1
                            ElseIf n > -128 Then
                                For k As Integer = 0 To -n
                                    planes(c)(o) = bytes(pos) : o += 1
                                Next
                                pos += 1
                            End If
                        Loop
                    Next
                Next
            Else
                Throw New NotSupportedException("The PSD stand-in reads raw or PackBits composites, not compression " & compression & ".")
            End If
            Dim colour As Integer = If(mode = FileFormats.Psd.ColorModes.Grayscale, 1, 3)
            Dim argb(width * height - 1) As Integer
            For i As Integer = 0 To argb.Length - 1
                Dim v(3) As Integer
                For c As Integer = 0 To 3
                    Dim plane As Integer = If(c < 3, If(colour = 1, 0, c), colour)
                    v(c) = If(plane < channels, Sample(planes(plane), i, bits), 255)
                Next
                argb(i) = (v(3) << 24) Or (v(0) << 16) Or (v(1) << 8) Or v(2)
            Next
            Return argb
        End Function

        Private Function Sample(plane As Byte(), i As Integer, bits As Integer) As Integer
            If bits = 8 Then Return plane(i)
            If bits = 16 Then Return ((CInt(plane(2 * i)) << 8) Or plane(2 * i + 1)) \ 257
            Dim f As Byte() = {plane(4 * i + 3), plane(4 * i + 2), plane(4 * i + 1), plane(4 * i)}
            Return CInt(Math.Min(1, Math.Max(0, BitConverter.ToSingle(f, 0))) * 255)
        End Function

        ''' <summary>A big-endian unsigned number of size bytes at pos, which moves past it.</summary>
        Private Function Num(bytes As Byte(), ByRef pos As Integer, size As Integer) As Integer
            Dim v As Integer = 0
            For k As Integer = 0 To size - 1
                v = (v << 8) Or bytes(pos + k)
            Next
            pos += size
            Return v
        End Function
    End Module
End Namespace
