Imports Engine = PRISAVIA.PRISAVIA_DLL.PRISAVIA

' The engine keeps its state in module globals, so tests must not run in parallel.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class EngineTests

    <Fact>
    Public Sub Host_creates_sets_resets_and_reads_version()
        Dim p As New Engine
        p.span = 3.2
        Assert.Equal(3.2F, p.span)
        Assert.True(p.reset())
        Assert.Matches("^\d+\.\d+\.\d+\.\d+$", p.getVersion())
        Assert.Equal(0, p.Error_Code)
    End Sub

End Class
