Imports Engine = PRISAVIA.PRISAVIA_DLL.PRISAVIA

' Drives the engine as the host example does, from the shipped example input files.
Friend Module Host

    ' A 225 mm deep deck under a 315 mm slab, 5.7 m span with one prop and a 16 mm bar per rib.
    Public ReadOnly DeepDeck() As String = {"typeofdeck = 0", "deck_h = 225", "deck_st = 600", "deck_wcr = 400", "deck_wtr = 120", "deck_t = 1.25",
        "deck_ap = 2600", "deck_ape = 2500", "deck_yp = 110", "deck_PNA = 110", "deck_Ix = 21000000", "Ixh = 19000000", "deck_MrP = 55",
        "deck_MrN = 45", "deck_Pw = 60", "deck_bearingW = 150", "slab_h = 315", "span = 5.7", "span1 = 5.7", "supwidth = 200", "bar_dia = 16",
        "bar_py = 500", "bar_yr = 70", "deck_Prop = 1", "propWidth = 100"}

    Function Load(file As String, ParamArray extra() As String) As Engine
        Dim engine As New Engine
        Dim path = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "example", file)
        ' An extra "-name" drops the file's lines that begin with name.
        For Each line In IO.File.ReadAllLines(path).Where(Function(l) Not extra.Contains("-" & l.Split(" "c)(0))).Concat(extra)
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
