' Stand-in for Aspose.PSD: pixels in and out of System.Drawing bitmaps (LockBits), scaling, greys, and a median-cut palette.
Imports System.Runtime.InteropServices
Imports Gdi = System.Drawing
Imports Gdi2D = System.Drawing.Drawing2D
Imports GdiImaging = System.Drawing.Imaging

Namespace Global.Aspose.PSD
    Friend Module Pixels
        ''' <summary>The bitmap's pixels as 32-bit ARGB values, row by row.</summary>
        Friend Function Read(b As Gdi.Bitmap) As Integer()
            Dim argb(b.Width * b.Height - 1) As Integer
            Dim data As GdiImaging.BitmapData = b.LockBits(New Gdi.Rectangle(0, 0, b.Width, b.Height), GdiImaging.ImageLockMode.ReadOnly, GdiImaging.PixelFormat.Format32bppArgb)
            For y As Integer = 0 To b.Height - 1
                Marshal.Copy(data.Scan0 + y * data.Stride, argb, y * b.Width, b.Width)
            Next
            b.UnlockBits(data)
            Return argb
        End Function

        Friend Function ToBitmap(argb As Integer(), width As Integer, height As Integer) As Gdi.Bitmap
            Dim b As New Gdi.Bitmap(width, height, GdiImaging.PixelFormat.Format32bppArgb)
            Dim data As GdiImaging.BitmapData = b.LockBits(New Gdi.Rectangle(0, 0, width, height), GdiImaging.ImageLockMode.WriteOnly, GdiImaging.PixelFormat.Format32bppArgb)
            For y As Integer = 0 To height - 1
                Marshal.Copy(argb, y * width, data.Scan0 + y * data.Stride, width)
            Next
            b.UnlockBits(data)
            Return b
        End Function

        ''' <summary>A new bitmap of the given size, resampled with a tent filter over premultiplied alpha: linear between pixels when
        ''' enlarging, an average over the pixels covered when shrinking. Edge pixels are repeated outward, so edges keep their alpha.</summary>
        Friend Function Scale(b As Gdi.Bitmap, width As Integer, height As Integer) As Gdi.Bitmap
            Dim src As Integer() = Read(b)
            Dim p(src.Length * 4 - 1) As Single
            For i As Integer = 0 To src.Length - 1
                Dim a As Single = ((src(i) >> 24) And 255) / 255.0F
                p(4 * i) = a
                For c As Integer = 1 To 3
                    p(4 * i + c) = ((src(i) >> (24 - 8 * c)) And 255) * a
                Next
            Next
            Dim across As Single() = Pass(p, b.Width, b.Height, width, True)
            Dim down As Single() = Pass(across, width, b.Height, height, False)
            Dim argb(width * height - 1) As Integer
            For i As Integer = 0 To argb.Length - 1
                Dim a As Single = down(4 * i)
                Dim v As Integer = CInt(Math.Min(255, Math.Max(0, Math.Floor(a * 255 + 0.5)))) << 24
                For c As Integer = 1 To 3
                    If a > 0 Then v = v Or (CInt(Math.Min(255, Math.Max(0, Math.Floor(down(4 * i + c) / a + 0.5)))) << (24 - 8 * c))
                Next
                argb(i) = v
            Next
            Return ToBitmap(argb, width, height)
        End Function

        ''' <summary>Resamples w x h premultiplied pixels (4 values each) to n along x (alongX) or along y.</summary>
        Private Function Pass(p As Single(), w As Integer, h As Integer, n As Integer, alongX As Boolean) As Single()
            Dim length As Integer = If(alongX, w, h), lines As Integer = If(alongX, h, w), outW As Integer = If(alongX, n, w)
            Dim o(If(alongX, n * h, w * n) * 4 - 1) As Single
            Dim ratio As Double = length / n, r As Double = Math.Max(1.0, ratio)
            For k As Integer = 0 To n - 1
                Dim centre As Double = (k + 0.5) * ratio - 0.5
                Dim taps As New List(Of Integer), weights As New List(Of Double)
                For i As Integer = CInt(Math.Ceiling(centre - r)) To CInt(Math.Floor(centre + r))
                    Dim weight As Double = 1 - Math.Abs(i - centre) / r
                    If weight > 0 Then taps.Add(Math.Min(length - 1, Math.Max(0, i))) : weights.Add(weight)
                Next
                Dim total As Double = weights.Sum()
                For line As Integer = 0 To lines - 1
                    Dim d As Integer = 4 * If(alongX, line * outW + k, k * outW + line)
                    For j As Integer = 0 To taps.Count - 1
                        Dim s As Integer = 4 * If(alongX, line * w + taps(j), taps(j) * w + line)
                        Dim f As Single = CSng(weights(j) / total)
                        For c As Integer = 0 To 3
                            o(d + c) += p(s + c) * f
                        Next
                    Next
                Next
            Next
            Return o
        End Function

        ''' <summary>Each pixel as a grey of its luminosity (0.299 R + 0.587 G + 0.114 B), alpha kept.</summary>
        Friend Function Grey(argb As Integer()) As Integer()
            Dim g(argb.Length - 1) As Integer
            For i As Integer = 0 To argb.Length - 1
                Dim l As Integer = Luma(argb(i))
                g(i) = (argb(i) And &HFF000000) Or (l << 16) Or (l << 8) Or l
            Next
            Return g
        End Function

        Friend Function Luma(argb As Integer) As Integer
            Return CInt(Math.Floor(0.299 * ((argb >> 16) And 255) + 0.587 * ((argb >> 8) And 255) + 0.114 * (argb And 255) + 0.5))
        End Function

        ''' <summary>Opaque pixels: each laid over white, as a format without alpha shows it.</summary>
        Friend Function OnWhite(argb As Integer()) As Integer()
            Dim o(argb.Length - 1) As Integer
            For i As Integer = 0 To argb.Length - 1
                Dim a As Integer = (argb(i) >> 24) And 255
                Dim v As Integer = &HFF000000
                For shift As Integer = 0 To 16 Step 8
                    Dim c As Integer = (argb(i) >> shift) And 255
                    v = v Or (((c * a + 255 * (255 - a) + 127) \ 255) << shift)
                Next
                o(i) = v
            Next
            Return o
        End Function

        ''' <summary>A palette of at most `colours` entries by median cut over the opaque colours, and each pixel's nearest entry.</summary>
        Friend Function Quantize(rgb As Integer(), colours As Integer, ByRef index As Byte()) As Gdi.Color()
            Dim counts As New Dictionary(Of Integer, Integer)
            For Each p As Integer In rgb
                Dim c As Integer = p And &HFFFFFF
                Dim n As Integer
                counts.TryGetValue(c, n)
                counts(c) = n + 1
            Next
            Dim boxes As New List(Of List(Of Integer)) From {counts.Keys.ToList()}
            Do While boxes.Count < colours
                ' Split the box whose widest channel is widest, at its pixel-weighted median along that channel.
                Dim best As Integer = -1, bestRange As Integer = 0, bestShift As Integer = 0
                For k As Integer = 0 To boxes.Count - 1
                    If boxes(k).Count < 2 Then Continue For
                    For shift As Integer = 0 To 16 Step 8
                        Dim sh As Integer = shift
                        Dim range As Integer = boxes(k).Max(Function(c) (c >> sh) And 255) - boxes(k).Min(Function(c) (c >> sh) And 255)
                        If range > bestRange Then best = k : bestRange = range : bestShift = shift
                    Next
                Next
                If best < 0 Then Exit Do
                Dim s As Integer = bestShift
                Dim sorted As List(Of Integer) = boxes(best).OrderBy(Function(c) (c >> s) And 255).ToList()
                Dim half As Long = sorted.Sum(Function(c) CLng(counts(c))) \ 2, run As Long = 0, cut As Integer = 1
                For k As Integer = 0 To sorted.Count - 2
                    run += counts(sorted(k))
                    cut = k + 1
                    If run >= half Then Exit For
                Next
                boxes(best) = sorted.GetRange(0, cut)
                boxes.Add(sorted.GetRange(cut, sorted.Count - cut))
            Loop
            Dim palette(boxes.Count - 1) As Gdi.Color
            For k As Integer = 0 To boxes.Count - 1
                Dim r As Long = 0, g As Long = 0, b As Long = 0, n As Long = 0
                For Each c As Integer In boxes(k)
                    Dim w As Integer = counts(c)
                    r += ((c >> 16) And 255) * w : g += ((c >> 8) And 255) * w : b += (c And 255) * w : n += w
                Next
                palette(k) = Gdi.Color.FromArgb(CInt(r / n), CInt(g / n), CInt(b / n))
            Next
            Dim nearest As New Dictionary(Of Integer, Byte)
            ReDim index(rgb.Length - 1)
            For i As Integer = 0 To rgb.Length - 1
                Dim c As Integer = rgb(i) And &HFFFFFF
                Dim found As Byte
                If Not nearest.TryGetValue(c, found) Then
                    Dim bestD As Integer = Integer.MaxValue
                    For k As Integer = 0 To palette.Length - 1
                        Dim dr As Integer = ((c >> 16) And 255) - palette(k).R, dg As Integer = ((c >> 8) And 255) - palette(k).G, db As Integer = (c And 255) - palette(k).B
                        Dim d As Integer = dr * dr + dg * dg + db * db
                        If d < bestD Then bestD = d : found = CByte(k)
                    Next
                    nearest(c) = found
                End If
                index(i) = found
            Next
            Return palette
        End Function

        ''' <summary>An indexed bitmap of 1, 4 or 8 bits a pixel holding the palette and the pixels' entries.</summary>
        Friend Function Indexed(bits As Integer, palette As Gdi.Color(), index As Byte(), width As Integer, height As Integer) As Gdi.Bitmap
            Dim format As GdiImaging.PixelFormat = If(bits = 1, GdiImaging.PixelFormat.Format1bppIndexed, If(bits = 4, GdiImaging.PixelFormat.Format4bppIndexed, GdiImaging.PixelFormat.Format8bppIndexed))
            Dim b As New Gdi.Bitmap(width, height, format)
            Dim pal As GdiImaging.ColorPalette = b.Palette
            For k As Integer = 0 To pal.Entries.Length - 1
                pal.Entries(k) = If(k < palette.Length, palette(k), Gdi.Color.Black)
            Next
            b.Palette = pal
            Dim data As GdiImaging.BitmapData = b.LockBits(New Gdi.Rectangle(0, 0, width, height), GdiImaging.ImageLockMode.WriteOnly, format)
            Dim row(data.Stride - 1) As Byte
            For y As Integer = 0 To height - 1
                Array.Clear(row, 0, row.Length)
                For x As Integer = 0 To width - 1
                    Dim v As Integer = index(y * width + x)
                    Dim bit As Integer = x * bits
                    ' The leftmost pixel sits in the byte's high bits.
                    row(bit \ 8) = CByte(row(bit \ 8) Or (v << (8 - bits - bit Mod 8)))
                Next
                Marshal.Copy(row, 0, data.Scan0 + y * data.Stride, data.Stride)
            Next
            b.UnlockBits(data)
            Return b
        End Function
    End Module
End Namespace
