' Does the COM host's part: creates EvsaRexToolKits and calls the public member named on the command line.
' Usage: GardaRa.Example MEMBER [ARG ...]   e.g. GardaRa.Example GetTextSize bg.png Hello "DejaVu Sans" 20 False False False False 0 0
' Each argument is converted to its parameter's type; an Optional one left out, or given as "" where it is not text, takes its default (a required one, Nothing); a Byte() one names the file whose bytes are passed.
Module Program
    Function Main(args As String()) As Integer
        If args.Length = 0 Then Console.Error.WriteLine("usage: GardaRa.Example MEMBER [ARG ...]") : Return 2
        Dim tk As New GardaRa.EvsaRexToolKits()
        Dim given As String() = args.Skip(1).ToArray()
        ' The first public member of that name whose parameter count fits the arguments given.
        Dim m = GetType(GardaRa.EvsaRexToolKits).GetMethods().FirstOrDefault(
            Function(x) String.Equals(x.Name, args(0), StringComparison.OrdinalIgnoreCase) AndAlso
                given.Length <= x.GetParameters().Length AndAlso
                given.Length >= x.GetParameters().Count(Function(p) Not p.IsOptional))
        If m Is Nothing Then Console.Error.WriteLine("no public member " & args(0) & " taking " & given.Length & " arguments") : Return 2
        Dim ps = m.GetParameters()
        Dim values(ps.Length - 1) As Object
        For i = 0 To ps.Length - 1
            Dim t As Type = If(ps(i).ParameterType.IsByRef, ps(i).ParameterType.GetElementType(), ps(i).ParameterType)
            values(i) = If(i < given.Length AndAlso (given(i) <> "" OrElse t Is GetType(String)), If(t Is GetType(Byte()), IO.File.ReadAllBytes(given(i)), If(t Is GetType(Object), given(i), TypeDescriptor.GetConverter(t).ConvertFromInvariantString(given(i)))), If(ps(i).IsOptional, ps(i).DefaultValue, Nothing))
        Next
        Dim result = m.Invoke(tk, values)
        If TypeOf result Is Array Then
            For Each item In CType(result, Array)
                Console.WriteLine(item)
            Next
        Else
            Console.WriteLine(If(result, "(Nothing)"))
        End If
        ' A Thread* member returns at once; as a host would, wait for its worker to end and print its result.
        If m.Name.StartsWith("Thread") Then
            Do Until tk.ThrdHasExit
                Threading.Thread.Sleep(100)
            Loop
            Console.WriteLine("ThreadDoResult = " & tk.ThreadDoResult)
        End If
        For i = 0 To ps.Length - 1
            If ps(i).ParameterType.IsByRef Then Console.WriteLine(ps(i).Name & " = " & If(values(i), "(Nothing)").ToString())
        Next
        Return 0
    End Function
End Module
