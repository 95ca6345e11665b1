' Stand-in for Aspose.PSD: the layer composition, per pixel, with each layer's opacity and blend mode.
Imports Aspose.PSD.FileFormats.Core.Blending
Imports Aspose.PSD.FileFormats.Psd.Layers

Namespace Global.Aspose.PSD
    ''' <summary>Lays layers, bottom first, on a transparent canvas. Colours and alphas are taken as 0 to 1. A layer pixel of alpha as
    ''' (its own alpha times the layer's Opacity) over a canvas pixel Cb of alpha ab gives
    '''   B = blend(Cb, Cs);  Cs' = (1 - ab) Cs + ab B;  ao = as + ab (1 - as);  Co = (as Cs' + (1 - as) ab Cb) / ao
    ''' so that the blend acts only where both are present, and a clear canvas shows the layer as it is.</summary>
    Friend Module Compose
        Friend Function Flatten(width As Integer, height As Integer, layers As Layer()) As Integer()
            Dim canvas(width * height - 1) As Integer
            For Each layer As Layer In layers
                If layer Is Nothing Then Continue For
                Dim src As Integer() = layer.GetArgb()
                Dim lw As Integer = layer.Width, lh As Integer = layer.Height
                Dim opacity As Double = layer.Opacity / 255.0
                ' Dissolve shows each pixel whole or not at all, with its alpha as the chance; the draw is the same on every save.
                Dim dice As New Random(0)
                For y As Integer = Math.Max(0, layer.Top) To Math.Min(height, layer.Top + lh) - 1
                    For x As Integer = Math.Max(0, layer.Left) To Math.Min(width, layer.Left + lw) - 1
                        Dim i As Integer = y * width + x
                        canvas(i) = Pixel(canvas(i), src((y - layer.Top) * lw + x - layer.Left), opacity, layer.BlendModeKey, dice)
                    Next
                Next
            Next
            Return canvas
        End Function

        Private Function Pixel(backdrop As Integer, source As Integer, opacity As Double, mode As BlendMode, dice As Random) As Integer
            Dim sa As Double = ((source >> 24) And 255) / 255.0 * opacity
            If mode = BlendMode.Dissolve Then sa = If(dice.NextDouble() < sa, 1.0, 0.0)
            If sa <= 0 Then Return backdrop
            Dim ba As Double = ((backdrop >> 24) And 255) / 255.0
            Dim cs As Double() = Channels(source), cb As Double() = Channels(backdrop)
            Dim b As Double() = Blend(mode, cb, cs)
            Dim ao As Double = sa + ba * (1 - sa)
            Dim result As Integer = To255(ao) << 24
            For c As Integer = 0 To 2
                Dim mixed As Double = (1 - ba) * cs(c) + ba * b(c)
                result = result Or (To255((sa * mixed + (1 - sa) * ba * cb(c)) / ao) << (16 - 8 * c))
            Next
            Return result
        End Function

        ''' <summary>R, G, B of an ARGB value, 0 to 1.</summary>
        Private Function Channels(argb As Integer) As Double()
            Return {((argb >> 16) And 255) / 255.0, ((argb >> 8) And 255) / 255.0, (argb And 255) / 255.0}
        End Function

        Private Function To255(v As Double) As Integer
            Return CInt(Math.Floor(Math.Min(1, Math.Max(0, v)) * 255 + 0.5))
        End Function

        ''' <summary>The blended colour of backdrop cb and source cs, both opaque.</summary>
        Friend Function Blend(mode As BlendMode, cb As Double(), cs As Double()) As Double()
            Select Case mode
                Case BlendMode.Hue
                    Return SetLum(SetSat(cs, Sat(cb)), Lum(cb))
                Case BlendMode.Saturation
                    Return SetLum(SetSat(cb, Sat(cs)), Lum(cb))
                Case BlendMode.Color
                    Return SetLum(cs, Lum(cb))
                Case BlendMode.Luminosity
                    Return SetLum(cb, Lum(cs))
                Case BlendMode.DarkerColor
                    ' The whole colour whose channels add up to less.
                    Return If(cs.Sum() < cb.Sum(), cs, cb)
                Case BlendMode.LighterColor
                    Return If(cs.Sum() > cb.Sum(), cs, cb)
            End Select
            Dim b(2) As Double
            For c As Integer = 0 To 2
                b(c) = Separable(mode, cb(c), cs(c))
            Next
            Return b
        End Function

        ''' <summary>One channel of the modes that treat R, G and B apart.</summary>
        Private Function Separable(mode As BlendMode, cb As Double, cs As Double) As Double
            Select Case mode
                Case BlendMode.Multiply
                    Return cb * cs
                Case BlendMode.Screen
                    Return cb + cs - cb * cs
                Case BlendMode.Overlay
                    Return HardLight(cs, cb)
                Case BlendMode.HardLight
                    Return HardLight(cb, cs)
                Case BlendMode.SoftLight
                    If cs <= 0.5 Then Return cb - (1 - 2 * cs) * cb * (1 - cb)
                    Dim d As Double = If(cb <= 0.25, ((16 * cb - 12) * cb + 4) * cb, Math.Sqrt(cb))
                    Return cb + (2 * cs - 1) * (d - cb)
                Case BlendMode.Darken
                    Return Math.Min(cb, cs)
                Case BlendMode.Lighten
                    Return Math.Max(cb, cs)
                Case BlendMode.ColorDodge
                    Return ColorDodge(cb, cs)
                Case BlendMode.ColorBurn
                    Return ColorBurn(cb, cs)
                Case BlendMode.LinearBurn
                    Return Math.Max(0, cb + cs - 1)
                Case BlendMode.LinearDodge
                    Return Math.Min(1, cb + cs)
                Case BlendMode.VividLight
                    Return If(cs <= 0.5, ColorBurn(cb, 2 * cs), ColorDodge(cb, 2 * cs - 1))
                Case BlendMode.LinearLight
                    Return Math.Min(1, Math.Max(0, cb + 2 * cs - 1))
                Case BlendMode.PinLight
                    Return If(cs <= 0.5, Math.Min(cb, 2 * cs), Math.Max(cb, 2 * cs - 1))
                Case BlendMode.HardMix
                    Return If(cb + cs >= 1, 1.0, 0.0)
                Case BlendMode.Difference
                    Return Math.Abs(cb - cs)
                Case BlendMode.Exclusion
                    Return cb + cs - 2 * cb * cs
                Case BlendMode.Subtract
                    Return Math.Max(0, cb - cs)
                Case BlendMode.Divide
                    If cs = 0 Then Return If(cb = 0, 0.0, 1.0)
                    Return Math.Min(1, cb / cs)
                Case Else
                    ' Normal, Dissolve (its pixels are already chosen), Passthrough and Absent.
                    Return cs
            End Select
        End Function

        Private Function HardLight(cb As Double, cs As Double) As Double
            If cs <= 0.5 Then Return cb * 2 * cs
            Dim s As Double = 2 * cs - 1
            Return cb + s - cb * s
        End Function

        Private Function ColorDodge(cb As Double, cs As Double) As Double
            If cb = 0 Then Return 0
            If cs >= 1 Then Return 1
            Return Math.Min(1, cb / (1 - cs))
        End Function

        Private Function ColorBurn(cb As Double, cs As Double) As Double
            If cb >= 1 Then Return 1
            If cs <= 0 Then Return 0
            Return 1 - Math.Min(1, (1 - cb) / cs)
        End Function

        ' The non-separable modes keep one colour's hue, saturation or luminosity (Lum = 0.3 R + 0.59 G + 0.11 B) and take the rest from
        ' the other; a colour pushed outside 0..1 by SetLum is pulled back toward its luminosity.
        Private Function Lum(c As Double()) As Double
            Return 0.3 * c(0) + 0.59 * c(1) + 0.11 * c(2)
        End Function

        Private Function Sat(c As Double()) As Double
            Return c.Max() - c.Min()
        End Function

        Private Function SetLum(c As Double(), l As Double) As Double()
            Dim d As Double = l - Lum(c)
            Dim r As Double() = {c(0) + d, c(1) + d, c(2) + d}
            Dim lr As Double = Lum(r), n As Double = r.Min(), x As Double = r.Max()
            For k As Integer = 0 To 2
                If n < 0 Then r(k) = lr + (r(k) - lr) * lr / (lr - n)
                If x > 1 Then r(k) = lr + (r(k) - lr) * (1 - lr) / (x - lr)
            Next
            Return r
        End Function

        Private Function SetSat(c As Double(), s As Double) As Double()
            Dim order As Integer() = {0, 1, 2}
            Array.Sort(order, Function(a, b) c(a).CompareTo(c(b)))
            Dim r(2) As Double
            Dim lo As Double = c(order(0)), mid As Double = c(order(1)), hi As Double = c(order(2))
            If hi > lo Then
                r(order(1)) = (mid - lo) * s / (hi - lo)
                r(order(2)) = s
            End If
            Return r
        End Function
    End Module
End Namespace
