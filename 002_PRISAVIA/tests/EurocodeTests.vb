Imports Engine = PRISAVIA.PRISAVIA_DLL.PRISAVIA

Public Class EurocodeTests

    <Fact>
    Public Sub Validated_inputs_report_bad_values()
        Dim p As New Engine
        p.typeofdeck = 7
        Assert.Equal(-2147219484, p.Error_Code)
        Assert.Equal(0, p.typeofdeck)
        p.spanType = 2
        Assert.Equal(0, p.Error_Code)
        p.spanType = 9
        Assert.NotEqual(0, p.Error_Code)
        p.slab_reinfType = 5
        Assert.NotEqual(0, p.Error_Code)
        p.curVersion = 42
        Assert.NotEqual(0, p.Error_Code)
    End Sub

    <Fact>
    Public Sub Single_span_analysis_matches_hand_checks()
        Dim p = Host.Load("ec_slab.txt")
        Assert.True(p.analyse())
        Assert.Equal(0, p.Error_Code)
        ' Normal stage, Leff = 3.0 m: M = wL²/8, V = wL/2.
        Host.Near(p.ns_udlT * 9 / 8, p.ns_Map, 0.001)
        Host.Near(p.ns_udlT * 3 / 2, p.ns_Va, 0.001)
        ' Imposed (3.5 + 1.0 kN/m²) deflection 5qL⁴/384EI, ten lumped loads give 0.8% less.
        Host.Near(5 * 4.5 * 3 ^ 4 / (384 * 210000000.0 * p.slab_Ix_mean / 1000000000000.0) * 1000, p.ns_def, 0.01)
        ' Construction stage: the 3 m working area covers the whole effective span.
        Dim L As Double = p.deck_leff
        Host.Near((1.35 * (p.lLoad_dld + p.lLoad_reinft) + 1.5 * (2 * p.lLoad_ilc + p.lLoad_dlcW)) * L ^ 2 / 8, p.cs_Map, 0.001)
        Assert.InRange(p.ufs_cs, 0.1, 1)
        Assert.InRange(p.ufs_ns, 0.1, 1)
        Assert.InRange(p.ufs_def, 0.1, 1)
        Assert.InRange(p.ufs_Fire, 0.1, 1)
        Assert.Equal({p.ufs_cs, p.ufs_ns, p.ufs_def, p.ufs_Fire}.Max(), p.ufs_MAX)
        ' Natural frequency from the dynamic deflection, 18/sqrt(mm).
        Host.Near(18 / Math.Sqrt(p.ns_defD), p.out_Slabdata_Frequency, 0.0001)
    End Sub

    <Theory>
    <InlineData("spanType = 2", "span2 = 3.0")>
    <InlineData("spanType = 2", "span2 = 2.4")>
    <InlineData("spanType = 3", "span2 = 3.0")>
    Public Sub Continuous_decks_have_lower_construction_moments(a As String, b As String)
        Dim oneSpan = Host.Load("ec_slab.txt")
        oneSpan.analyse()
        ' The engine's state is shared, so the value is read before the next run.
        Dim singleMap As Single = oneSpan.cs_Map
        Dim p = Host.Load("ec_slab.txt", a, b)
        Assert.True(p.analyse())
        Assert.Equal(0, p.Error_Code)
        Assert.InRange(p.cs_Map, 0.5 * singleMap, 0.95 * singleMap)
        Assert.True(p.ufs_ee > 0)
        ' The unredistributed hogging moment of the governing case, which chkBM reads for unequal spans.
        Assert.True(p.cs_Man > 0)
    End Sub

    <Fact>
    Public Sub Partial_interaction_lowers_the_sagging_resistance()
        Dim mk = Host.Load("ec_slab.txt")
        mk.analyse()
        Dim mkResistance As Single = mk.ns_MrP
        Dim p = Host.Load("ec_slab.txt", "deck_LongShearMeth = 2")
        Assert.True(p.analyse())
        Assert.True(p.ns_MrP < mkResistance)
        ' Longitudinal shear is within the partial-interaction moment check, not the m-k check.
        Assert.Equal(0.0F, p.ufs_gg)
    End Sub

    <Fact>
    Public Sub Propped_deck_spans_between_props()
        Dim p = Host.Load("ec_slab.txt", "deck_Prop = 1", "propWidth = 100")
        Assert.True(p.analyse())
        ' Two 1.5 m bays: about a quarter of the unpropped moment.
        Assert.InRange(p.cs_Map, 1.0, 2.0)
        Assert.True(p.ns_defpr > 0)
        ' The two-span interior reaction 1.25 w L of a 1.5 m bay under the unfactored loads.
        Host.Near(1.25 * (p.lLoad_dlc + p.lLoad_reinft + p.lLoad_dld) * 1.5, p.cs_Vpr, 0.0001)
    End Sub

    <Fact>
    Public Sub Deep_deck_with_bars()
        Dim p = Host.Load("ec_slab.txt", Host.DeepDeck)
        Assert.True(p.analyse())
        Assert.Equal(0, p.Error_Code)
        ' The deck's web resistance adds to the concrete shear resistance.
        Assert.True(p.ns_Vr > 60)
        Assert.InRange(p.ufs_ns, 0.1, 1)
    End Sub

    <Fact>
    Public Sub Additional_loads_are_stored_and_raise_the_forces()
        Dim p = Host.Load("ec_slab.txt")
        Assert.True(p.addParallelLoad(1, 2, 300, 50, 1000, 2000))
        Assert.True(p.addPerpendicularLoad(1, 2, 300, 50, 1500))
        Assert.True(p.addPointLoad(3, 4, 100, 50, 1500, 200))
        Assert.True(p.analyse())
        Dim v() As Single = Nothing, b0() As Single = Nothing, tf() As Single = Nothing, x0() As Single = Nothing, x1() As Single = Nothing, t() As String = Nothing
        Assert.True(p.getParallelLoad(v, t, b0, tf, x0, x1))
        Assert.Equal({"S", "L", "S", "L"}, t.Skip(1))
        Assert.Equal(15.0F, v(3))
        Assert.Equal(1400.0F, x0(3))
        Assert.True(p.getPerpendicularLoad(v, t, b0, tf, x0))
        Assert.Equal(1500.0F, x0(2))
        Assert.InRange(p.ns_Map, 14.0, 40.0)
        Assert.False(Single.IsNaN(p.ns_Va))
        ' The concentrated loads are checked for punching shear.
        Assert.InRange(p.ufs_pp, 0.01, 1)
        Assert.NotEqual("", p.punch_failLoad)
    End Sub

    <Fact>
    Public Sub PrintCS_and_printNS_alone()
        Dim p = Host.Load("ec_slab.txt")
        Assert.True(p.printCS())
        Assert.True(p.cs_Map > 0)
        Assert.Equal(0.0F, p.ns_Map)
        Dim q = Host.Load("ec_slab.txt")
        Assert.True(q.printNS())
        Assert.True(q.ns_Map > 0)
    End Sub

    <Fact>
    Public Sub Graphics_points_and_index_errors()
        Dim p = Host.Load("ec_slab.txt")
        Assert.Equal(0.0F, p.tM(1))
        Assert.Equal(-2147219495, p.Error_Code)
        ' Before analyse, CalcGraphics runs it first.
        Dim q = Host.Load("ec_slab.txt", "lLoad_ilo = 5")
        Assert.True(q.CalcGraphics(11))
        Host.Near(-q.ns_Map, q.tM(6), 0.001)
        p.analyse()
        Assert.True(p.CalcGraphics(11))
        Assert.Equal(3.0F, p.Position(11))
        Host.Near(-p.ns_Map, p.tM(6), 0.001)
        Host.Near(p.ns_Va, p.tV(1), 0.001)
        ' The shear at the centroids is the UDL shear: zero at mid-span, antisymmetric about it.
        Assert.InRange(p.tV(6), -0.001F, 0.001F)
        Host.Near(-p.tV(10), p.tV(2), 0.0001)
        Assert.True(p.DefT(6) < 0)
        Assert.Equal(0.0F, p.tM(12))
        Assert.Equal(-2147219494, p.Error_Code)
        ' The normal-stage element results: the last element centroid lies inside the span.
        Assert.InRange(p.ns_defii(5), 0.0001, 0.01)
        Assert.Equal(0.0F, p.ns_xi(100000))
        Assert.NotEqual(0, p.Error_Code)
    End Sub

    <Fact>
    Public Sub Minimum_mesh_and_bar_are_selected()
        Dim p = Host.Load("ec_slab.txt", "mesh_type = ")
        Assert.True(p.analyse())
        Assert.StartsWith("A", p.mesh_CalculatedMesh)
        Dim q = Host.Load("ec_slab.txt", "bar_dia = 1", "fire_Meth = 1", "bar_py = 500", "bar_yr = 30")
        q.analyse()
        Assert.NotEqual("", q.bar_CalculatedBar)
    End Sub

End Class
