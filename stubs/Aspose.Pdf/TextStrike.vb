' Stand-in for Aspose.Pdf (a paid library that can't be had): takes the old glyphs of changed text out of a page's content streams through PDFsharp's content parser, so that the old text leaves the text layer.
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.Content
Imports PdfSharp.Pdf.Content.Objects

Namespace Global.Aspose.Pdf.Text
    ''' <summary>Counts a page's glyphs in the order they are drawn, as PdfPig numbers its letters, and turns each glyph to strike
    ''' into a TJ move as wide as the glyph's advance, so the rest of the line keeps its place. Glyphs inside forms are counted
    ''' and left as they are.</summary>
    Friend Class TextStrike
        Private ReadOnly _strike As Dictionary(Of Integer, Double)   ' glyph number -> its width (times the horizontal scale), in thousandths of an em
        Private _count, _struck As Integer

        Private Class State
            Public Font As PdfDictionary
            Public Size, Tc, Tw As Double
            Public Th As Double = 1
            Public Function Copy() As State
                Return CType(MemberwiseClone(), State)
            End Function
        End Class

        Private Sub New(strike As Dictionary(Of Integer, Double))
            _strike = strike
        End Sub

        ''' <summary>Strikes the glyphs out of the page's own content streams; True when all are out. Nothing changes where the content
        ''' cannot be followed (a font whose code length is unknown, a string PDFsharp decoded) or where its glyphs are not the
        ''' letterCount that PdfPig read, for then the numbers name other glyphs.</summary>
        Friend Shared Function Strike(pp As PdfPage, glyphs As Dictionary(Of Integer, Double), letterCount As Integer) As Boolean
            Dim s As New TextStrike(glyphs)
            Dim resources As PdfDictionary = pp.Elements.GetDictionary("/Resources")
            Dim changed As New List(Of KeyValuePair(Of PdfDictionary, CSequence))
            Dim state As New State(), stack As New Stack(Of State)
            Try
                For i As Integer = 0 To pp.Contents.Elements.Count - 1
                    Dim stream As PdfDictionary = CType(pp.Contents.Elements.GetObject(i), PdfDictionary)
                    Dim seq As CSequence = ContentReader.ReadContent(stream.Stream.UnfilteredValue)
                    If s.Walk(seq, resources, state, stack, True) Then changed.Add(New KeyValuePair(Of PdfDictionary, CSequence)(stream, seq))
                Next
            Catch ex As Exception
                Return False
            End Try
            If s._count <> letterCount Then Return False
            For Each c In changed
                c.Key.Elements.Remove("/Filter")
                c.Key.Elements.Remove("/DecodeParms")
                c.Key.Stream.Value = c.Value.ToContent()
            Next
            Return s._struck = glyphs.Count
        End Function

        Private Shared Function Number(o As CObject) As Double
            If TypeOf o Is CInteger Then Return CType(o, CInteger).Value
            Return CType(o, CReal).Value
        End Function

        Private Shared Function Named(resources As PdfDictionary, kind As String, name As String) As PdfDictionary
            Dim group As PdfDictionary = If(resources Is Nothing, Nothing, TryCast(resources.Elements.GetObject(kind), PdfDictionary))
            Return If(group Is Nothing, Nothing, TryCast(group.Elements.GetObject(name), PdfDictionary))
        End Function

        Private Shared Function MakeOp(name As String, ParamArray operands As CObject()) As COperator
            Dim result As COperator = OpCodes.OperatorFromName(name)
            For Each o As CObject In operands
                result.Operands.Add(o)
            Next
            Return result
        End Function

        ''' <summary>Counts the glyphs of a content sequence, striking those asked for when strike is True; True when it changed.</summary>
        Private Function Walk(seq As CSequence, resources As PdfDictionary, ByRef state As State, stack As Stack(Of State), strike As Boolean) As Boolean
            Dim changed As Boolean = False
            Dim k As Integer = 0
            While k < seq.Count
                Dim op As COperator = TryCast(seq(k), COperator)
                If op Is Nothing Then k += 1 : Continue While
                Dim args As CSequence = op.Operands
                Select Case op.OpCode.Name
                    Case "q" : stack.Push(state.Copy())
                    Case "Q" : If stack.Count > 0 Then state = stack.Pop()
                    Case "Tf" : state.Font = Named(resources, "/Font", CType(args(0), CName).Name) : state.Size = Number(args(1))
                    Case "Tc" : state.Tc = Number(args(0))
                    Case "Tw" : state.Tw = Number(args(0))
                    Case "Tz" : state.Th = Number(args(0)) / 100
                    Case "Do"
                        Dim form As PdfDictionary = Named(resources, "/XObject", CType(args(0), CName).Name)
                        If form IsNot Nothing AndAlso form.Elements.GetName("/Subtype") = "/Form" Then
                            Dim own As PdfDictionary = TryCast(form.Elements.GetObject("/Resources"), PdfDictionary)
                            Dim inner As State = state.Copy()
                            Walk(ContentReader.ReadContent(form.Stream.UnfilteredValue), If(own, resources), inner, New Stack(Of State), False)
                        End If
                    Case "TJ", "Tj", "'", """"
                        Dim name As String = op.OpCode.Name
                        If name = """" Then state.Tw = Number(args(0)) : state.Tc = Number(args(1))
                        Dim shown As CSequence = If(name = "TJ", CType(args(0), CSequence), args)
                        Dim items As New List(Of CObject)
                        For Each o As CObject In shown
                            If TypeOf o Is CString OrElse (name = "TJ" AndAlso TypeOf o Is CNumber) Then items.Add(o)
                        Next
                        Dim struck As CArray = Show(items, state, strike)
                        If struck IsNot Nothing Then
                            Dim replacement As New List(Of COperator)
                            If name = """" Then replacement.AddRange({MakeOp("Tw", args(0)), MakeOp("Tc", args(1))})
                            If name <> "TJ" AndAlso name <> "Tj" Then replacement.Add(MakeOp("T*"))
                            replacement.Add(MakeOp("TJ", struck))
                            seq.RemoveAt(k)
                            For Each r As COperator In replacement
                                seq.Insert(k, r)
                                k += 1
                            Next
                            k -= 1
                            changed = True
                        End If
                End Select
                k += 1
            End While
            Return changed
        End Function

        ''' <summary>The bytes of one character code each, as the font reads them: two for an Identity-H composite font, else one.</summary>
        Private Shared Function CodeLength(font As PdfDictionary) As Integer
            If font Is Nothing Then Throw New NotSupportedException("No font.")
            If font.Elements.GetName("/Subtype") <> "/Type0" Then Return 1
            If font.Elements.GetName("/Encoding") = "/Identity-H" Then Return 2
            Throw New NotSupportedException("A composite font's codes are not followed.")
        End Function

        ''' <summary>Counts the glyphs of shown strings and numbers (a TJ array's items); a new TJ array without the glyphs to strike,
        ''' or Nothing when none of them is here.</summary>
        Private Function Show(items As List(Of CObject), state As State, strike As Boolean) As CArray
            Dim size As Integer = CodeLength(state.Font)
            Dim result As New CArray()
            Dim any As Boolean = False
            Dim kept As New System.Text.StringBuilder(), kind As CStringType = CStringType.String
            Dim move As Double = 0
            Dim flush As Action =
                Sub()
                    If kept.Length > 0 Then result.Add(New CString With {.Value = kept.ToString(), .CStringType = kind}) : kept.Clear()
                End Sub
            Dim addMove As Action =
                Sub()
                    If move <> 0 Then result.Add(New CReal With {.Value = Math.Round(move, 3)}) : move = 0
                End Sub
            For Each item As CObject In items
                Dim s As CString = TryCast(item, CString)
                If s Is Nothing Then
                    flush() : move += Number(item)
                    Continue For
                End If
                If s.CStringType <> CStringType.String AndAlso s.CStringType <> CStringType.HexString Then Throw New NotSupportedException("A decoded string.")
                kind = s.CStringType
                For p As Integer = 0 To s.Value.Length - size Step size
                    Dim n As Integer = _count
                    _count += 1
                    Dim width As Double
                    If strike AndAlso _strike.TryGetValue(n, width) Then
                        flush()
                        Dim spacing As Double = state.Tc + If(size = 1 AndAlso s.Value(p) = " "c, state.Tw, 0)
                        move -= width / state.Th + If(state.Size <> 0, spacing * 1000 / state.Size, 0)
                        any = True
                        _struck += 1
                    Else
                        addMove()
                        kept.Append(s.Value, p, size)
                    End If
                Next
            Next
            flush() : addMove()
            Return If(any, result, Nothing)
        End Function
    End Class
End Namespace
