Imports pelnoRo.lorvaraEurocodeSupportCalcs
Imports pelnoRo.lorvaraEurocodeLibrary
Imports pelnoRo.lorvaraEurocodeTypes.common.types
Imports pelnoRo.lorvaraEurocodeTypes.slab.types

Public Class SupportCalcsTests

    ''' <summary>
    ''' Passes when the difference is within tol, inclusive.
    ''' </summary>
    Friend Shared Sub Near(expected As Double, actual As Double, tol As Double)
        Assert.True(Math.Abs(expected - actual) <= tol, $"expected {expected}, got {actual}")
    End Sub

    ''' <summary>
    ''' EIsag is fixed at 105000, and main takes a(0) to a(8), so callers pass at least nine values;
    ''' the result is r(0) deflections, r(1) shears, r(2) moments.
    ''' </summary>
    Private Shared Function RunIEM(EIhog As Double, k As Double, slope As Double, FvRd As Double, ParamArray a() As Double) As Double()()
        Dim iem As New lorvara_IEM_method With {.EIsag = 105000, .EIhog_noshear = EIhog, .EIhog_k = k, .EIhog_m = slope, .FvRd = FvRd}
        Dim X() As Double = Nothing, V() As Double = Nothing, Mom() As Double = Nothing
        iem.main(a(0), a(1), a(2), a(3), a(4), a(5), a(6), a(7), a(8), X, V, Mom)
        Return {X, V, Mom}
    End Function

    <Fact>
    Public Sub IEM_two_equal_spans_closed_form()
        ' EIhog_m = 0 removes the shear term, so the hogging stiffness equals EIsag and the beam
        ' is uniform.
        Dim iem As New lorvara_IEM_method With {.EIsag = 105000, .EIhog_noshear = 105000, .EIhog_k = 1, .EIhog_m = 0}
        Dim X() As Double = Nothing, V() As Double = Nothing, M() As Double = Nothing
        ' The zero-length, unloaded first span leaves a two-span beam with w = 5000 and L = 3:
        ' support moment wL²/8 = 5625, end shears 3wL/8 = 5625, and shears beside the support
        ' 5wL/8 = 9375.
        iem.main(0, 3, 3, 0, 5000, 5000, 0, 0, 0, X, V, M)
        Assert.Equal(1502, M.Length)
        Near(5625, M(1001), 1)
        Near(-5625, V(501), 1)
        Near(9375, V(1000), 1)
        Near(-9375, V(1001), 1)
        Near(5625, V(1500), 1)
        Assert.Equal(0, M(300))
        Near(-0.014309, X(600), 0.00002)
        Near(-0.0208907, X.Min(), 0.00002)
        Near(1.124248, iem.get_coordinate_at_indx_position(688), 0.000001)
        ' Each span has 500 points: 1001 is the middle support at 3 m, 1501 is the far end at 6 m,
        ' and 1502 lies past the end.
        Near(3, iem.get_coordinate_at_indx_position(1001), 0.000001)
        Near(6, iem.get_coordinate_at_indx_position(1501), 0.000001)
        Assert.True(Double.IsNaN(iem.get_coordinate_at_indx_position(1502)))
    End Sub

    <Fact>
    Public Sub IEM_three_equal_spans()
        ' Three spans with w = 5000 and L = 3: end shear 0.4wL = 6000, shear just before the first
        ' interior support 0.6wL = 9000, and the moment there 0.1wL² = 4500.
        Dim r = RunIEM(105000, 1, 0, 0, 3, 3, 3, 5000, 5000, 5000, 0, 0, 0)
        Near(4500, r(2)(501), 1)
        Near(-6000, r(1)(1), 1)
        Near(9000, r(1)(500), 1)
        Near(-0.0265533, r(0).Min(), 0.00003)
    End Sub

    <Fact>
    Public Sub IEM_hogging_stiffness_falls_with_support_shear()
        ' E1: V_s = 11150.32 gives f = 1 - 0.5*11150.32/30000 and a softer hogging region.
        Dim r = RunIEM(84000, 1, -0.5, 30000, 0, 3, 3, 0, 5637, 162, 1125, 0, 3)
        Near(3021.96, r(2)(1001), 1)
        ' Indices 501 to 1000 are the first loaded span, and its lowest moment is the sagging
        ' peak.
        Near(-6171.29, r(2).Skip(501).Take(500).Min(), 1)
        Near(11150.32, r(1)(1000), 1)
        Near(-764.32, r(1)(1500), 1)
        Near(-0.0517401, r(0).Min(), 0.00005)
    End Sub

    <Fact>
    Public Sub IEM_triple_span_patch_over_support_and_uplift()
        Dim r = RunIEM(84000, 1, -0.5, 30000, 3, 3, 3, 5637, 5637, 162, 1125, 1.5, 4.5)
        Near(5771.8, r(2)(501), 1)
        Near(1695.9, r(2)(1001), 1)
        Near(-6953.44, r(1)(1), 1)
        Near(-322.3, r(1)(1500), 1)
        Near(-0.0310978, r(0).Min(), 0.00003)
        ' Here the end shear at index 1500 has the opposite sign to the two-span 5625, and the
        ' tolerances are wider.
        Dim u = RunIEM(84000, 1, -0.5, 30000, 0, 4.0, 1.2, 0, 5637, 120, 1125, 0.5, 3.5)
        Near(8138.46, u(2)(1001), 8)
        Near(-6710.05, u(1)(1500), 7)
    End Sub

    <Fact>
    Public Sub SimpleSpan_both_arrangements()
        Dim sbe As New lorvara_cls_SimpleBeamEquations
        Dim M1, M2, R1, R2, d As Double
        sbe.calcForces_comdek_unpropped_simply_supported_span(4.0, 1, 210000000000.0, 0.0000005, 1.35, 1.5, 120, 750, 750, 2900, M1, M2, R1, R2, d)
        Near(13383.375, M1, 0.001)
        Near(13244.2122, M2, 0.001)
        Near(12961.5, R1, 0.001)
        Near(13383.375, R2, 0.001)
        Near(0.095873, d, 0.000001)
        ' R2 = 8452.5 gives w = 2 × 8452.5 / 2.5 = 6762, and 6762 × 2.5² / 8 = 5282.8125 for both
        ' moments.
        sbe.calcForces_comdek_unpropped_simply_supported_span(2.5, 1, 210000000000.0, 0.0000005, 1.35, 1.5, 120, 750, 750, 2900, M1, M2, R1, R2, d)
        Near(5282.8125, M1, 0.001)
        Near(M1, M2, 0.001)
        Near(8452.5, R2, 0.001)
    End Sub

    <Fact>
    Public Sub ConcreteStrength_normal_and_lightweight()
        Dim opts As New EC_loading_and_material_options
        Dim fcu, Ecm As Double
        ' Ecm = 22000((fck + 8)/10)^0.3 = 22000 × 4^0.3 = 33345.764.
        opts.getConcreteStrength(en_EC_NADs.NAD_UK, en_EC_concrete_type.NWC, 2400, 32, fcu, Ecm)
        Near(40.2, fcu, 0.000001)
        Near(33345.764, Ecm, 0.001)
        ' Lightweight concrete scales 22000 × 3.8^0.3 = 32836.568 by (1850/2200)², giving
        ' 23219.66.
        opts.getConcreteStrength(en_EC_NADs.NAD_UK, en_EC_concrete_type.LWC, 1850, 30, fcu, Ecm)
        Near(33, fcu, 0.000001)
        Near(23219.66, Ecm, 0.001)
        ' A density of 0 leaves 32836.568 unscaled.
        opts.getConcreteStrength(en_EC_NADs.NAD_UK, en_EC_concrete_type.LWC, 0, 30, fcu, Ecm)
        Near(32836.568, Ecm, 0.001)
    End Sub

    <Fact>
    Public Sub BeamAnalysePL_point_loads()
        ' EI = 2100; the left reaction is (10 × 4 + 4 × 1.5)/5 = 9.2 and the right one 4.8, so the
        ' moments under the loads are 9.2 × 1 and 4.8 × 1.5 = 7.2.
        Dim b As New lorvara_cls_Beam_Analyse_PL With {.span = 5, .Imajor = 0.00001, .YoungMod = 210000000.0}
        b.node_coordinates = New ArrayList From {0.0, 1.0, 2.0, 3.5, 5.0}
        b.node_forces = New ArrayList From {0.0, 10.0, 0.0, 4.0, 0.0}
        b.runBeamAnalysis()
        Near(9.2, b.results_M(1), 0.000001)
        Near(7.2, b.results_M(3), 0.000001)
        Near(9.2, b.results_V(0), 0.000001)
        ' The mean of the shear either side of a loaded node: 9.2 - 10/2.
        Near(4.2, b.results_V(1), 0.000001)
        Near(-4.8, b.results_V(4), 0.000001)
        Near(0.010714286, b.results_deflection(2), 0.000000001)
        Near(9.2, b.results_shear_diagram_area, 0.000001)
        Assert.IsType(Of Double)(b.results_deflection(0))
        ' Four forces against five coordinates make the analysis throw.
        b.node_forces.RemoveAt(0)
        Assert.Throws(Of ArgumentException)(Sub() b.runBeamAnalysis())
    End Sub

End Class
