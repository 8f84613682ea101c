Imports Engine = PRISAVIA.PRISAVIA_DLL.PRISAVIA

' The host's part: reads an input file, one line each. "name = value" sets that property;
' addParallelLoad, addPerpendicularLoad, addPointLoad, addFireData, addFireFibreData, analyse,
' printCS, printNS, CalcGraphics n and reset call those methods; "print name ..." prints
' properties, or tM/tV/DefT/Position for 1..n.
Module Program

    Function Main(args() As String) As Integer
        Dim engine As New Engine
        Dim points As Integer = 0
        For Each raw In IO.File.ReadAllLines(args(0))
            Dim line = raw.Trim()
            If line = "" Or line.StartsWith("#") Then Continue For
            Dim words = line.Split({" "c, vbTab}, StringSplitOptions.RemoveEmptyEntries)
            If line.Contains("=") Then
                Dim parts = line.Split("="c)
                CallByName(engine, parts(0).Trim(), CallType.Let, parts(1).Trim())
            ElseIf words(0) = "print" Then
                For Each name In words.Skip(1)
                    If {"tM", "tV", "DefT", "Position"}.Contains(name) Then
                        Dim values As New List(Of String)
                        For i = 1 To points
                            values.Add(CStr(CallByName(engine, name, CallType.Get, i)))
                        Next
                        Console.WriteLine("{0} = {1}", name, String.Join(" ", values))
                    Else
                        Console.WriteLine("{0} = {1}", name, CallByName(engine, name, CallType.Get))
                    End If
                Next
            Else
                Dim arguments = words.Skip(1).Select(Function(w) CObj(CSng(w))).ToArray()
                If words(0) = "CalcGraphics" Then points = CInt(words(1))
                Dim result = CallByName(engine, words(0), CallType.Method, arguments)
                Console.WriteLine("{0} -> {1}  Error_Code = {2}  Error_Message = {3}  Error_Source = {4}", line, result, engine.Error_Code, engine.Error_Message, engine.Error_Source)
            End If
        Next
        Return 0
    End Function

End Module
