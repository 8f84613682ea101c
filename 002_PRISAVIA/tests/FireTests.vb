Public Class FireTests

    <Fact>
    Public Sub Shallow_deck_mesh_fire_BS_hand_check()
        Dim p = Host.Load("bs_slab.txt")
        Assert.True(p.analyse())
        ' Fire load 0.8*ilo + ilp plus the self weights over Leff = 3.0 - 0.1 m.
        Host.Near(0.8 * 3.5 + 1.0, p.fire_FIL1 + p.fire_FIL2, 0.0001)
        Host.Near((p.fire_FIL1 + p.fire_FIL2 + p.fire_SLW) * 2.9 ^ 2 / 8, p.fire_Ma, 0.001)
        Host.Near(p.fire_Ma / p.fire_Mr, p.ufs_Fire, 0.001)
        Dim mr60 As Single = p.fire_Mr
        ' A longer fire period heats the mesh further and lowers the resistance.
        Dim q = Host.Load("bs_slab.txt", "fire_prd = 120")
        q.analyse()
        Assert.True(q.fire_Mr < mr60)
        ' The A193 bars' centres lie 7/2 mm below the cover, as an unlisted area's at 28.5 mm.
        Dim c = Host.Load("bs_slab.txt", "mesh_type = X", "mesh_A = 193.0001", "mesh_cover = 28.5")
        c.analyse()
        Host.Near(mr60, c.fire_Mr, 0.00001)
        Assert.True(c.reset())
        Assert.Equal(0.0F, c.fire_FIL1)
    End Sub

    <Fact>
    Public Sub Shallow_deck_continuous_and_bar_method_EC()
        Dim p = Host.Load("ec_slab.txt", "spanType = 2", "span2 = 3.0")
        Assert.True(p.analyse())
        ' Two spans add the hogging capacity to the span resistance.
        Assert.True(p.fire_Mr > p.fire_Msag)
        Assert.Equal(-1.0F, p.fire_upLift)
        Host.Near(p.out_Fire_total_UDL * 1, 4.401649 + 0.5 * 4.5, 0.001)
        Dim q = Host.Load("ec_slab.txt", "fire_Meth = 1", "bar_dia = 12", "bar_py = 500", "bar_yr = 30")
        Assert.True(q.analyse())
        ' The other method takes the sagging resistance from the bars alone.
        Assert.Equal(0.0F, q.fire_Mhog)
        Assert.InRange(q.ufs_Fire, 0.01, 1)
    End Sub

    <Theory>
    <InlineData("deck_h = 225", "conType = 1")>
    <InlineData("deck_h = 225", "conType = 2")>
    <InlineData("deck_h = 210", "conType = 1")>
    Public Sub Deep_deck_fire_tables(depth As String, support As String)
        Dim p = Host.Load("ec_slab.txt", Host.DeepDeck.Concat({depth, support}).ToArray())
        Assert.True(p.analyse())
        Assert.Equal(0, p.Error_Code)
        Assert.True(p.fire_Msag > 0)
        Host.Near(p.fire_Ma / p.fire_Mr, p.ufs_Fire, 0.001)
    End Sub

    <Fact>
    Public Sub Fibre_slab_with_fire_data()
        Dim p = Host.Load("fibre_slab.txt", "span2 = 2.4")
        Assert.True(p.analyse())
        ' The fire combination's imposed loads, taken at psi1 = 0.5.
        Assert.Equal({3.5F, 1.0F}, {p.Fire_ilo, p.Fire_ilp})
        Host.Near(0.5 * (3.5 + 1.0), p.fire_FIL1 + p.fire_FIL2, 0.0001)
        Assert.Equal(0, p.Error_Code)
        Assert.Equal(9999800.0F, p.Max_mom)
        Assert.Equal(-7999900.0F, p.Min_mom)
        Assert.True(p.FibreMaxSupMom > 0)
        Assert.True(p.FibreMaxSpanMom < 0)
        Host.Near(Math.Max(p.Fire_UF1, p.Fire_UF2), p.ufs_Fire, 0.0001)
        Assert.Equal(50.0F, p.FibreShearBondCapacity)
        Assert.Equal(2900.0F, p.out_Fire_Span1)
        Host.Near(p.FibreMaxSpanMom, p.out_Fire_Adj_mom / 1000000.0, 0.0001)
        Assert.Equal(p.FibreForceinSteelDeck, p.out_Fire_Force)
        Assert.True(p.FibreBondUnityFactor > 0)
        Assert.Equal(p.FibreBondUnityFactor, p.out_Fire_UF_bond)
        ' The fire diagram points run along both spans.
        Assert.True(p.Fire_xi(10) > p.Fire_xi(2))
        Assert.NotEqual(0.0F, p.Fire_Mi(5))
        Assert.Equal(0.0F, p.Fire_xi(11))
        Assert.Equal(-2147219489, p.Error_Code)
        ' The fire reactions carry a 1 + 2 kN line load and a 1 + 2 kN/m load over 1 m as well.
        Dim reactions = p.Fire_Ri(1) + p.Fire_Ri(2) + p.Fire_Ri(3)
        Dim q = Host.Load("fibre_slab.txt", "span2 = 2.4", "addPerpendicularLoad 1 2 300 50 1500", "addParallelLoad 1 2 300 50 1000 2000")
        Assert.True(q.analyse())
        Host.Near(reactions + 6, q.Fire_Ri(1) + q.Fire_Ri(2) + q.Fire_Ri(3), 0.0001)
    End Sub

    <Fact>
    Public Sub Missing_fire_or_fibre_data_is_an_error()
        Dim p = Host.Load("ec_slab.txt", "slab_reinfType = 0", "fire_prdmax = 120")
        Assert.False(p.analyse())
        Assert.Equal(&H800407D1, p.Error_Code)
        Assert.Equal("Fire fibre data were not supplied.", p.Error_Message)
        Dim q = Host.Load("ec_slab.txt", "-addFireData")
        Assert.False(q.analyse())
        Assert.Equal(-2147219504, q.Error_Code)
    End Sub

End Class
