''' <summary>
''' Loads a BS slab input through Host.Load, with any extra input lines, runs analyse, printCS or
''' CalcGraphics, and checks the engine's outputs against hand results and against one another. Over
''' the 3 m span, ns_udlT × 9/8 and × 3/2 are wL²/8 and wL/2, and the deflection check is 5qL⁴/384EI
''' with q = 4.5, E = 205000000 and slab_Ix_mean scaled by 10⁻¹², the result times 1000. Continuous
''' and propped decks are compared with a single span analysed first. The graphics arrays are
''' one-based and are read after CalcGraphics.
''' </summary>
Public Class BS5950Tests

    <Fact>
    Public Sub Single_span_analysis_matches_hand_checks()
        Dim p = Host.Load("bs_slab.txt")
        Assert.True(p.analyse())
        Assert.Equal(0, p.Error_Code)
        Host.Near(p.ns_udlT * 9 / 8, p.ns_Map, 0.001)
        Host.Near(p.ns_udlT * 3 / 2, p.ns_Va, 0.001)
        Host.Near(5 * 4.5 * 3 ^ 4 / (384 * 205000000.0 * p.slab_Ix_mean / 1000000000000.0) * 1000, p.ns_def, 0.01)
        Assert.InRange(p.ufs_cs, 0.1, 1)
        Assert.InRange(p.ufs_ns, 0.1, 1)
        Assert.InRange(p.ufs_def, 0.1, 1)
    End Sub

    <Theory>
    <InlineData("spanType = 2", "span2 = 3.0", "")>
    <InlineData("spanType = 2", "span2 = 3.0", "iem_flag = True")>
    <InlineData("spanType = 2", "span2 = 2.4", "")>
    <InlineData("spanType = 3", "span2 = 3.0", "")>
    <InlineData("deck_Prop = 1", "propWidth = 100", "")>
    Public Sub Construction_stage_of_continuous_and_propped_decks(a As String, b As String, c As String)
        Dim oneSpan = Host.Load("bs_slab.txt")
        Assert.True(oneSpan.printCS())
        Dim singleMap As Single = oneSpan.cs_Map
        Dim p = Host.Load("bs_slab.txt", a, b, c)
        Assert.True(p.printCS())
        Assert.Equal(0, p.Error_Code)
        ' Continuity or props must bring the construction moment to between 10% and 90% of the
        ' single-span value.
        Assert.InRange(p.cs_Map, 0.1 * singleMap, 0.9 * singleMap)
        Assert.True(p.cs_Man > 0)
    End Sub

    <Fact>
    Public Sub Normal_stage_with_a_point_load()
        Dim p = Host.Load("bs_slab.txt", "addPointLoad 3 4 100 50 1500 200", "deck_Prop = 1", "propWidth = 100")
        Assert.True(p.analyse())
        ' The factored point load at midspan adds to the UDL moment.
        Assert.True(p.ns_Map > p.ns_udlT * 9 / 8 + 1)
        Assert.True(p.CalcGraphics(7))
        ' Seven points over 3 m are 0.5 m apart, so point 4 is mid-span, and tM has the opposite
        ' sign to ns_Map.
        Host.Near(p.ns_Map, -p.tM(4), 0.01)
        Assert.Equal(1.5F, p.Position(4))
        ' The deflection curves add up: zero at the support, the sum of the three at mid-span.
        Assert.Equal(0.0F, p.DefT(1))
        Host.Near(-(p.ns_def + p.ns_defA + p.ns_defpr), p.DefT(4), 0.0001)
    End Sub

    <Fact>
    Public Sub Graphics_51_point_branch_is_one_based()
        ' Before analyse, or for another point count, CalcGraphics runs it before drawing.
        Dim q = Host.Load("bs_slab.txt")
        Assert.True(q.CalcGraphics(11))
        ' Point 6 of 11 and point 26 of 51 both lie at mid-span.
        Host.Near(-q.ns_Map, q.tM(6), 0.001)
        Assert.True(q.CalcGraphics(51))
        Host.Near(-q.ns_Map, q.tM(26), 0.001)
        Dim p = Host.Load("bs_slab.txt")
        p.analyse()
        Assert.True(p.CalcGraphics(51))
        Host.Near(-p.ns_Map, p.tM(26), 0.001)
        Assert.Equal(0.0F, p.tM(1))
        Assert.True(p.DefT(26) < 0)
        ' Point 52 is past the last one, so it reads 0 and sets an error code.
        Assert.Equal(0.0F, p.tM(52))
        Assert.NotEqual(0, p.Error_Code)
    End Sub

    <Fact>
    Public Sub Deep_deck_and_minimum_reinforcement()
        Dim p = Host.Load("bs_slab.txt", Host.DeepDeck)
        Assert.True(p.analyse())
        Assert.True(p.ns_Vr > 60)
        Assert.InRange(p.ufs_ns, 0.1, 1)
        Dim m = Host.Load("bs_slab.txt", "mesh_type = ")
        m.analyse()
        Assert.StartsWith("A", m.mesh_CalculatedMesh)
    End Sub

End Class
