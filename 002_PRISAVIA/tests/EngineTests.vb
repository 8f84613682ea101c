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

    <Theory>
    <InlineData("ec_slab.txt", "")>
    <InlineData("bs_slab.txt", "lLoad_cdL = 130")>
    Public Sub Construction_stage_ponding_adds_concrete_over_the_deflection(file As String, limit As String)
        ' At span 3.5 the construction-stage deflection is enough that lLoad_dlcp is positive,
        ' cs_def exceeds cs_def1 and ufs_ii passes 1.
        Dim p = Host.Load(file, "span = 3.5", "span1 = 3.5", limit)
        Assert.True(p.printCS())
        Assert.True(p.lLoad_dlcp > 0)
        Assert.True(p.cs_def > p.cs_def1)
        Assert.True(p.ufs_ii > 1)
        ' Without the span change, lLoad_dlcp stays at exactly zero.
        Dim q = Host.Load(file, limit)
        Assert.True(q.printCS())
        Assert.Equal(0.0F, q.lLoad_dlcp)
    End Sub

End Class
