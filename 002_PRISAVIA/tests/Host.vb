Imports Engine = PRISAVIA.PRISAVIA_DLL.PRISAVIA

' Drives the engine as the host example does, from the shipped example input files.
Friend Module Host

    Function Load(file As String, ParamArray extra() As String) As Engine
        Dim engine As New Engine
        Dim path = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "example", file)
        For Each line In IO.File.ReadAllLines(path).Concat(extra)
            Dim words = line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            If line.Contains("=") Then
                Dim parts = line.Split("="c)
                CallByName(engine, parts(0).Trim(), CallType.Let, parts(1).Trim())
            ElseIf words.Length > 0 AndAlso words(0).StartsWith("add") Then
                CallByName(engine, words(0), CallType.Method, words.Skip(1).Select(Function(w) CObj(CSng(w))).ToArray())
            End If
        Next
        Return engine
    End Function

    Sub Near(expected As Double, actual As Double, relTol As Double)
        Assert.True(Math.Abs(expected - actual) <= relTol * Math.Abs(expected), $"expected {expected}, got {actual}")
    End Sub

End Module
