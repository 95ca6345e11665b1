' Stand-in for Aspose.Pdf (a paid library that can't be had): finds the machine's TrueType fonts through fontconfig's fc-match for PDFsharp.
Imports System.Diagnostics
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts

Namespace Global.Aspose.Pdf.Text
    ''' <summary>Resolves a family name (with "|cjk" added for Chinese, Japanese or Korean text) to the TrueType font fc-match picks.</summary>
    Friend Class FcFontResolver
        Implements IFontResolver

        Private Shared ReadOnly Lock As New Object()

        ''' <summary>An XFont for the text in the family named by the caller, at size points.</summary>
        Friend Shared Function FontFor(family As String, size As Double, text As String) As XFont
            SyncLock Lock
                If GlobalFontSettings.FontResolver Is Nothing Then GlobalFontSettings.FontResolver = New FcFontResolver()
            End SyncLock
            If String.IsNullOrEmpty(family) Then family = "Arial"
            family = System.Text.RegularExpressions.Regex.Replace(family, "^[A-Z]{6}\+", "")
            If text.Any(Function(c) AscW(c) >= &H2E80) Then family &= "|cjk"
            Return New XFont(family, If(size > 0, size, 12), XFontStyleEx.Regular, New XPdfFontOptions(PdfSharp.Pdf.PdfFontEncoding.Unicode))
        End Function

        Public Function ResolveTypeface(familyName As String, isBold As Boolean, isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Dim parts As String() = familyName.Split("|"c)
            Dim pattern As String = System.Text.RegularExpressions.Regex.Replace(parts(0), "([-:,\\])", "\$1") & ":fontformat=TrueType"
            If parts.Length > 1 Then pattern &= ":lang=zh-cn"
            If isBold Then pattern &= ":weight=bold"
            If isItalic Then pattern &= ":slant=italic"
            Dim found As String() = FcMatch(pattern).Split("|"c)
            Dim bold As Boolean = isBold AndAlso CInt(Val(found(2))) < 200
            Dim italic As Boolean = isItalic AndAlso CInt(Val(found(3))) = 0
            Return New FontResolverInfo(found(0) & "|" & found(1), bold, italic)
        End Function

        Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
            Dim parts As String() = faceName.Split("|"c)
            Dim data As Byte() = File.ReadAllBytes(parts(0))
            If data.Length > 12 AndAlso System.Text.Encoding.ASCII.GetString(data, 0, 4) = "ttcf" Then Return FromCollection(data, CInt(Val(parts(1))))
            Return data
        End Function

        ''' <summary>One font of a TrueType collection (.ttc) as a font file of its own, which PDFsharp can read.</summary>
        Private Shared Function FromCollection(ttc As Byte(), index As Integer) As Byte()
            Dim start As Integer = U32(ttc, 12 + 4 * index)
            Dim tables As Integer = (CInt(ttc(start + 4)) << 8) Or ttc(start + 5)
            Dim headerLength As Integer = 12 + 16 * tables
            Dim result As New MemoryStream()
            result.Write(ttc, start, headerLength)
            Dim header As Byte() = result.ToArray()
            Dim offset As Integer = headerLength
            Dim body As New MemoryStream()
            For t As Integer = 0 To tables - 1
                Dim record As Integer = 12 + 16 * t
                Dim tableOffset As Integer = U32(ttc, start + record + 8)
                Dim tableLength As Integer = U32(ttc, start + record + 12)
                header(record + 8) = CByte((offset >> 24) And &HFF) : header(record + 9) = CByte((offset >> 16) And &HFF)
                header(record + 10) = CByte((offset >> 8) And &HFF) : header(record + 11) = CByte(offset And &HFF)
                body.Write(ttc, tableOffset, tableLength)
                Dim pad As Integer = (4 - tableLength Mod 4) Mod 4
                body.Write(New Byte(3) {}, 0, pad)
                offset += tableLength + pad
            Next
            Dim font As New MemoryStream()
            font.Write(header, 0, header.Length)
            body.WriteTo(font)
            Return font.ToArray()
        End Function

        Private Shared Function U32(b As Byte(), i As Integer) As Integer
            Return (CInt(b(i)) << 24) Or (CInt(b(i + 1)) << 16) Or (CInt(b(i + 2)) << 8) Or b(i + 3)
        End Function

        Private Shared Function FcMatch(pattern As String) As String
            Dim info As New ProcessStartInfo("fc-match", "-f ""%{file}|%{index}|%{weight}|%{slant}"" " & Quote(pattern)) With {
                .UseShellExecute = False, .RedirectStandardOutput = True, .CreateNoWindow = True}
            Using p As Process = Process.Start(info)
                Dim result As String = p.StandardOutput.ReadToEnd()
                p.WaitForExit()
                Return result.Trim()
            End Using
        End Function
    End Class
End Namespace
