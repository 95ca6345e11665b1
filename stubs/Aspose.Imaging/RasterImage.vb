' Stand-in for Aspose.Imaging (a paid library that can't be had): RasterImage's pixel work, filters and colour adjustments.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports Aspose.Imaging.ImageFilters.FilterOptions

Namespace Global.Aspose.Imaging
    Partial Public Class RasterImage
        ''' <summary>Writes one ARGB value a pixel, row by row, into the rectangle.</summary>
        Public Sub SaveArgb32Pixels(rectangle As Rectangle, pixels As Integer())
            WritePixels(rectangle, pixels)
        End Sub

        ''' <summary>Runs the filter the options name over the rectangle; alpha is kept.</summary>
        Public Sub Filter(rectangle As Rectangle, options As FilterOptionsBase)
            Dim r As System.Drawing.Rectangle = System.Drawing.Rectangle.Intersect(rectangle.ToGdi(), New System.Drawing.Rectangle(0, 0, Width, Height))
            If r.Width <= 0 OrElse r.Height <= 0 Then Return
            Dim area As New Rectangle(r.X, r.Y, r.Width, r.Height)
            Dim pixels As Integer() = ReadPixels(area)
            Dim planes As Double()() = {Plane(pixels, 16), Plane(pixels, 8), Plane(pixels, 0)}
            For c As Integer = 0 To 2
                planes(c) = FilterPlane(planes(c), r.Width, r.Height, options)
            Next
            For i As Integer = 0 To pixels.Length - 1
                pixels(i) = (pixels(i) And &HFF000000) Or (Clamp(planes(0)(i)) << 16) Or (Clamp(planes(1)(i)) << 8) Or Clamp(planes(2)(i))
            Next
            WritePixels(area, pixels)
        End Sub

        ''' <summary>Adds brightness (-255 to 255) to each colour channel.</summary>
        Public Sub AdjustBrightness(brightness As Integer)
            MapChannels(Function(v, c) v + brightness)
        End Sub

        ''' <summary>Spreads (contrast above 0, up to 100) or gathers (below 0, down to -100) the channels about mid-grey.</summary>
        Public Sub AdjustContrast(contrast As Single)
            Dim factor As Double = ((100 + contrast) / 100.0) ^ 2
            MapChannels(Function(v, c) (v - 127.5) * factor + 127.5)
        End Sub

        ''' <summary>Gamma per channel: a gamma above 1 lightens the mid-tones, below 1 darkens them.</summary>
        Public Sub AdjustGamma(gammaRed As Single, gammaGreen As Single, gammaBlue As Single)
            Dim gammas As Single() = {gammaRed, gammaGreen, gammaBlue}
            MapChannels(Function(v, c) 255 * (v / 255) ^ (1 / gammas(c)))
        End Sub

        ''' <summary>Applies f(value, channel 0 = red, 1 = green, 2 = blue) to every pixel.</summary>
        Private Sub MapChannels(f As Func(Of Double, Integer, Double))
            Dim lookup(2, 255) As Integer
            For c As Integer = 0 To 2
                For v As Integer = 0 To 255
                    lookup(c, v) = Clamp(f(v, c))
                Next
            Next
            Dim pixels As Integer() = ReadPixels(Bounds)
            For i As Integer = 0 To pixels.Length - 1
                Dim p As Integer = pixels(i)
                pixels(i) = (p And &HFF000000) Or (lookup(0, (p >> 16) And 255) << 16) Or (lookup(1, (p >> 8) And 255) << 8) Or lookup(2, p And 255)
            Next
            WritePixels(Bounds, pixels)
        End Sub

        Private Function ReadPixels(area As Rectangle) As Integer()
            Dim data As BitmapData = Bitmap.LockBits(area.ToGdi(), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
            Dim pixels(area.Width * area.Height - 1) As Integer
            For y As Integer = 0 To area.Height - 1
                Marshal.Copy(data.Scan0 + y * data.Stride, pixels, y * area.Width, area.Width)
            Next
            Bitmap.UnlockBits(data)
            Return pixels
        End Function

        Private Sub WritePixels(area As Rectangle, pixels As Integer())
            Dim data As BitmapData = Bitmap.LockBits(area.ToGdi(), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
            For y As Integer = 0 To area.Height - 1
                Marshal.Copy(pixels, y * area.Width, data.Scan0 + y * data.Stride, area.Width)
            Next
            Bitmap.UnlockBits(data)
        End Sub

        Private Shared Function Plane(pixels As Integer(), shift As Integer) As Double()
            Return pixels.Select(Function(p) CDbl((p >> shift) And 255)).ToArray()
        End Function

        Private Shared Function Clamp(v As Double) As Integer
            Return CInt(Math.Max(0, Math.Min(255, Math.Round(v))))
        End Function

        ''' <summary>One colour plane (w × h) through the filter; edges repeat the border pixels.</summary>
        Private Shared Function FilterPlane(p As Double(), w As Integer, h As Integer, options As FilterOptionsBase) As Double()
            If TypeOf options Is MedianFilterOptions Then
                Dim r As Integer = Math.Max(1, CType(options, MedianFilterOptions).Size \ 2)
                Return Neighbourhood(p, w, h, r, AddressOf Median)
            ElseIf TypeOf options Is BilateralSmoothingFilterOptions Then
                Dim r As Integer = Math.Max(1, CType(options, BilateralSmoothingFilterOptions).Size \ 2)
                Return Bilateral(p, w, h, r, Math.Max(1, r / 2.0), 25)
            ElseIf TypeOf options Is GaussianBlurFilterOptions Then
                Dim o As GaussianBlurFilterOptions = options
                Return Convolve(p, w, h, GaussianKernel(o.Radius, o.Sigma))
            ElseIf TypeOf options Is SharpenFilterOptions Then
                ' Unsharp mask: the image plus its difference from a Gaussian blur of it.
                Dim o As SharpenFilterOptions = options
                Dim blurred As Double() = Convolve(p, w, h, GaussianKernel(Math.Max(1, o.Size \ 2), o.Sigma))
                Return p.Select(Function(v, i) 2 * v - blurred(i)).ToArray()
            ElseIf TypeOf options Is GaussWienerFilterOptions Then
                Dim o As GaussWienerFilterOptions = options
                Return WienerDeconvolve(p, w, h, GaussianKernel(o.Radius, Math.Max(0.5, o.Radius / 2.0)), o.Smooth)
            ElseIf TypeOf options Is MotionWienerFilterOptions Then
                Dim o As MotionWienerFilterOptions = options
                Return WienerDeconvolve(p, w, h, MotionKernel(o.Length, o.Angle), o.Smooth)
            End If
            Return p
        End Function

        Private Shared Function Median(values As List(Of Double)) As Double
            values.Sort()
            Return values(values.Count \ 2)
        End Function

        Private Shared Function Neighbourhood(p As Double(), w As Integer, h As Integer, r As Integer, f As Func(Of List(Of Double), Double)) As Double()
            Dim result(p.Length - 1) As Double, values As New List(Of Double)
            For y As Integer = 0 To h - 1
                For x As Integer = 0 To w - 1
                    values.Clear()
                    For dy As Integer = -r To r
                        For dx As Integer = -r To r
                            values.Add(p(Math.Min(h - 1, Math.Max(0, y + dy)) * w + Math.Min(w - 1, Math.Max(0, x + dx))))
                        Next
                    Next
                    result(y * w + x) = f(values)
                Next
            Next
            Return result
        End Function

        ''' <summary>Weights neighbours by distance (spatialSigma) and by likeness of value (rangeSigma), so edges stay sharp.</summary>
        Private Shared Function Bilateral(p As Double(), w As Integer, h As Integer, r As Integer, spatialSigma As Double, rangeSigma As Double) As Double()
            Dim result(p.Length - 1) As Double
            For y As Integer = 0 To h - 1
                For x As Integer = 0 To w - 1
                    Dim centre As Double = p(y * w + x), sum As Double = 0, weights As Double = 0
                    For dy As Integer = -r To r
                        For dx As Integer = -r To r
                            Dim v As Double = p(Math.Min(h - 1, Math.Max(0, y + dy)) * w + Math.Min(w - 1, Math.Max(0, x + dx)))
                            Dim weight As Double = Math.Exp(-(dx * dx + dy * dy) / (2 * spatialSigma ^ 2) - (v - centre) ^ 2 / (2 * rangeSigma ^ 2))
                            sum += weight * v : weights += weight
                        Next
                    Next
                    result(y * w + x) = sum / weights
                Next
            Next
            Return result
        End Function

        ''' <summary>A normalised (2 radius + 1)² Gaussian kernel.</summary>
        Private Shared Function GaussianKernel(radius As Integer, sigma As Double) As Double(,)
            radius = Math.Max(1, radius)
            If sigma <= 0 Then sigma = radius / 2.0
            Dim k(2 * radius, 2 * radius) As Double, sum As Double = 0
            For y As Integer = -radius To radius
                For x As Integer = -radius To radius
                    k(y + radius, x + radius) = Math.Exp(-(x * x + y * y) / (2 * sigma * sigma))
                    sum += k(y + radius, x + radius)
                Next
            Next
            Return Normalise(k, sum)
        End Function

        ''' <summary>A normalised line of the given length through the kernel's centre, at angle degrees.</summary>
        Private Shared Function MotionKernel(length As Integer, angle As Double) As Double(,)
            Dim radius As Integer = Math.Max(1, length \ 2)
            Dim k(2 * radius, 2 * radius) As Double, sum As Double = 0
            Dim dx As Double = Math.Cos(angle * Math.PI / 180), dy As Double = -Math.Sin(angle * Math.PI / 180)
            For t As Integer = -radius To radius
                Dim x As Integer = CInt(Math.Round(t * dx)) + radius, y As Integer = CInt(Math.Round(t * dy)) + radius
                If k(y, x) = 0 Then k(y, x) = 1 : sum += 1
            Next
            Return Normalise(k, sum)
        End Function

        Private Shared Function Normalise(k As Double(,), sum As Double) As Double(,)
            For y As Integer = 0 To k.GetUpperBound(0)
                For x As Integer = 0 To k.GetUpperBound(1)
                    k(y, x) /= sum
                Next
            Next
            Return k
        End Function

        Private Shared Function Convolve(p As Double(), w As Integer, h As Integer, k As Double(,)) As Double()
            Dim r As Integer = k.GetUpperBound(0) \ 2, result(p.Length - 1) As Double
            For y As Integer = 0 To h - 1
                For x As Integer = 0 To w - 1
                    Dim sum As Double = 0
                    For dy As Integer = -r To r
                        For dx As Integer = -r To r
                            sum += k(dy + r, dx + r) * p(Math.Min(h - 1, Math.Max(0, y + dy)) * w + Math.Min(w - 1, Math.Max(0, x + dx)))
                        Next
                    Next
                    result(y * w + x) = sum
                Next
            Next
            Return result
        End Function

        ''' <summary>Undoes the blur kernel k in the frequency domain: F = G·conj(H)·(1 + K) / (|H|² + K), with the noise
        ''' ratio K = smooth / 100, so flat areas keep their level and a larger smooth gives a softer result.</summary>
        Private Shared Function WienerDeconvolve(p As Double(), w As Integer, h As Integer, k As Double(,), smooth As Double) As Double()
            Dim r As Integer = k.GetUpperBound(0) \ 2
            Dim fw As Integer = 1, fh As Integer = 1
            While fw < w + 2 * r : fw *= 2 : End While
            While fh < h + 2 * r : fh *= 2 : End While
            ' The plane sits in the middle of the padded area, whose rest repeats the border pixels.
            Dim gRe(fh - 1, fw - 1) As Double, gIm(fh - 1, fw - 1) As Double, hRe(fh - 1, fw - 1) As Double, hIm(fh - 1, fw - 1) As Double
            For y As Integer = 0 To fh - 1
                For x As Integer = 0 To fw - 1
                    gRe(y, x) = p(Math.Min(h - 1, Math.Max(0, y - r)) * w + Math.Min(w - 1, Math.Max(0, x - r)))
                Next
            Next
            For y As Integer = -r To r
                For x As Integer = -r To r
                    hRe((y + fh) Mod fh, (x + fw) Mod fw) = k(y + r, x + r)
                Next
            Next
            Fft2(gRe, gIm, False) : Fft2(hRe, hIm, False)
            Dim noise As Double = Math.Max(0, smooth) / 100
            For y As Integer = 0 To fh - 1
                For x As Integer = 0 To fw - 1
                    Dim power As Double = hRe(y, x) ^ 2 + hIm(y, x) ^ 2, gain As Double = (1 + noise) / (power + noise + 0.000000001)
                    Dim re As Double = (gRe(y, x) * hRe(y, x) + gIm(y, x) * hIm(y, x)) * gain
                    Dim im As Double = (gIm(y, x) * hRe(y, x) - gRe(y, x) * hIm(y, x)) * gain
                    gRe(y, x) = re : gIm(y, x) = im
                Next
            Next
            Fft2(gRe, gIm, True)
            Dim result(p.Length - 1) As Double
            For y As Integer = 0 To h - 1
                For x As Integer = 0 To w - 1
                    result(y * w + x) = gRe(y + r, x + r)
                Next
            Next
            Return result
        End Function

        ''' <summary>2-D FFT in place over rows then columns (sizes are powers of two); the inverse divides by the size.</summary>
        Private Shared Sub Fft2(re As Double(,), im As Double(,), inverse As Boolean)
            Dim h As Integer = re.GetLength(0), w As Integer = re.GetLength(1)
            Dim rowRe(w - 1) As Double, rowIm(w - 1) As Double, colRe(h - 1) As Double, colIm(h - 1) As Double
            For y As Integer = 0 To h - 1
                For x As Integer = 0 To w - 1 : rowRe(x) = re(y, x) : rowIm(x) = im(y, x) : Next
                Fft(rowRe, rowIm, inverse)
                For x As Integer = 0 To w - 1 : re(y, x) = rowRe(x) : im(y, x) = rowIm(x) : Next
            Next
            For x As Integer = 0 To w - 1
                For y As Integer = 0 To h - 1 : colRe(y) = re(y, x) : colIm(y) = im(y, x) : Next
                Fft(colRe, colIm, inverse)
                For y As Integer = 0 To h - 1 : re(y, x) = colRe(y) : im(y, x) = colIm(y) : Next
            Next
        End Sub

        Private Shared Sub Fft(re As Double(), im As Double(), inverse As Boolean)
            Dim n As Integer = re.Length, j As Integer = 0
            For i As Integer = 1 To n - 1
                Dim bit As Integer = n >> 1
                While (j And bit) <> 0 : j = j Xor bit : bit >>= 1 : End While
                j = j Or bit
                If i < j Then
                    Dim t As Double = re(i) : re(i) = re(j) : re(j) = t
                    t = im(i) : im(i) = im(j) : im(j) = t
                End If
            Next
            Dim size As Integer = 2
            While size <= n
                Dim angle As Double = 2 * Math.PI / size * If(inverse, 1, -1)
                For start As Integer = 0 To n - 1 Step size
                    For k As Integer = 0 To size \ 2 - 1
                        Dim cRe As Double = Math.Cos(angle * k), cIm As Double = Math.Sin(angle * k)
                        Dim a As Integer = start + k, b As Integer = a + size \ 2
                        Dim tRe As Double = re(b) * cRe - im(b) * cIm, tIm As Double = re(b) * cIm + im(b) * cRe
                        re(b) = re(a) - tRe : im(b) = im(a) - tIm
                        re(a) += tRe : im(a) += tIm
                    Next
                Next
                size *= 2
            End While
            If inverse Then
                For i As Integer = 0 To n - 1 : re(i) /= n : im(i) /= n : Next
            End If
        End Sub
    End Class
End Namespace
