Imports pelnoRo.lorvaraEurocodeLibrary
Imports pelnoRo.lorvaraEurocodeLibrary.EC_slab_member_check
Imports pelnoRo.lorvaraEurocodeTypes.common.types
Imports pelnoRo.lorvaraEurocodeTypes.slab.types

''' <summary>
''' Each test builds its own EC_slab_PIM or calls the shared EC_slab_section_check. rslt receives
''' the detail records that some checks fill, and the tests read them back after the call.
''' </summary>
Public Class SlabTests

    Private ReadOnly ss As New EC_slab_section_check
    Private strix As String = ""
    Private rslt As rslt_int

    Private Shared Sub Near(expected As Double, actual As Double, tol As Double)
        SupportCalcsTests.Near(expected, actual, tol)
    End Sub

    <Fact>
    Public Sub MkMethod_longitudinal_shear()
        Dim VlRd, UF As Double
        Dim m As New EC_slab_member_check
        m.LongitudinalShearResistance_mk_method(16000, 1000, 100, 1.25, 1500, 1000, 200, 0.1, VlRd, UF, strix)
        Assert.Equal(32000.0, VlRd)
        Assert.Equal(0.5, UF)
    End Sub

    Private Shared Function NewPim() As EC_slab_PIM
        ' 3 m span under a full UDL of 5: ten elements of 0.3 carrying 1.5 each.
        Dim seg As New EC_slab_PIM.pim_point_indx
        ReDim seg.pt(1)
        seg.pt(0).coord = 0 : seg.pt(0).load_value = 5 : seg.pt(0).type = EC_slab_PIM.pim_pttype.ptStart
        seg.pt(1).coord = 3 : seg.pt(1).load_value = 5 : seg.pt(1).type = EC_slab_PIM.pim_pttype.ptEnd
        seg.load_type = EC_slab_PIM.en_load_type.full_UDL
        ' fypd × Ape = 350 kN is the steel force and 0.85 × fcd = 17000 kN/m² the concrete stress,
        ' so xpl = 350/17000 m. The overall depth is 0.07 + 0.06 = 0.13 m.
        Dim pim As New EC_slab_PIM With {
            .LoadSegments = {seg}, .slab_span = 3, .depth_of_concrete_above_ribs = 0.07, .depth_of_deck = 0.06,
            .Ape_effective_area_of_steel_sect = 0.001, .fypd = 350000, .fcd = 20000, .tau_uRd = 200,
            .deck_PNA_dist_from_bottom_of_deck = 0.03, .deck_ENA_dist_from_bottom_of_deck = 0.03,
            .Mpa_design_plastic_resist_moment_eff_sect = 5, .youngMod = 210000000.0, .Imajor = 0.000002}
        Return pim
    End Function

    <Fact>
    Public Sub PIM_full_interaction_with_mk()
        Dim r = NewPim()(en_longShearMeth.mk)
        ' There are 12 entries: index 0 is the left support, 1 to 10 are the elements and 11 is
        ' the right support. Node forces of 1.5 at centroids 0.15, 0.45 and so on give V_des(0) =
        ' 7.5.
        Assert.Equal(12, r.M_des.Count)
        Near(7.5, CDbl(r.V_des(0)), 0.000001)
        ' The shear area is 7.5 × 0.15 + (6 + 4.5 + 3 + 1.5) × 0.3 = 5.625. This is also the
        ' moment at element 5 (x = 1.35): 7.5 × 1.35 − 1.5 × (1.2 + 0.9 + 0.6 + 0.3).
        Near(5.625, r.results_shear_diagram_area, 0.000001)
        ' Steel governs: xpl = 350/17000, z = 0.13 - xpl/2 - 0.03, MplRd = 31.397
        Near(31.3970588, CDbl(r.M_plRd(5)), 0.000001)
        ' UF_max = 5.625 / 31.397 = 0.17916. The mirror element 6 carries the same moment, and
        ' index 5 is the one reported.
        Near(0.17915691, r.UF_max, 0.0000001)
        Assert.Equal(5, r.UF_max_indx)
        ' This matches 5wL⁴/384EI = 5 × 5 × 81 / (384 × 420) ≈ 0.01256 m, with EI = 210e6 × 2e-6,
        ' within the 0.0001 tolerance.
        Near(0.0124554, CDbl(r.deflection(5)), 0.0001)
    End Sub

    <Fact>
    Public Sub PIM_partial_interaction_governs_near_the_ends()
        Dim r = NewPim()(en_longShearMeth.PartialInteraction)
        ' At element 3 (x = 0.75), Nc = 200 × 0.75 = 150 kN < 350. Then 150 × (0.13 − 0.5 ×
        ' 150/17000 − 0.03) + 1.25 × 5 × (1 − 150/350) = 14.338 + 3.571 = 17.910.
        Near(17.9096639, CDbl(r.M_plRd(3)), 0.000001)
        ' M = 7.5 × 0.75 − 1.5 × (0.6 + 0.3) = 4.275, so UF = 4.275 / 17.910 = 0.2387, which beats
        ' the midspan value of 0.179.
        Near(0.23869795, r.UF_max, 0.0000001)
        ' Elements 3 and 8 mirror each other about midspan.
        Assert.Contains(r.UF_max_indx, {3, 8})
    End Sub

    <Fact>
    Public Sub PIM_short_interval_and_default_load_type()
        ' A second UDL from 1.4 to 2.9 m sets the element length to 0.15, so the 0.1 m interval
        ' before the support is one element and the mesh still ends at the span end.
        Dim seg As New EC_slab_PIM.pim_point_indx
        ReDim seg.pt(1)
        seg.pt(0).coord = 1.4 : seg.pt(0).load_value = 2 : seg.pt(0).type = EC_slab_PIM.pim_pttype.ptStart
        seg.pt(1).coord = 2.9 : seg.pt(1).load_value = 2 : seg.pt(1).type = EC_slab_PIM.pim_pttype.ptEnd
        seg.load_type = EC_slab_PIM.en_load_type.full_UDL
        Dim pim = NewPim()
        Dim udl As New EC_slab_PIM.pim_point_indx
        ReDim udl.pt(1)
        ' pt(0) keeps coordinate 0 and neither point of this UDL sets a type, yet the element
        ' lengths still add up to the 3 m span.
        udl.pt(1).coord = 3 : udl.pt(0).load_value = 5 : udl.pt(1).load_value = 5
        udl.load_type = EC_slab_PIM.en_load_type.full_UDL
        pim.LoadSegments = {udl, seg}
        Dim r = pim(en_longShearMeth.mk)
        ' The last element centroid sits at 2.95, which puts a 0.1 element against the support at
        ' 3.
        Near(3.0, r.element_length.Cast(Of Double).Sum(), 0.000000001)
        Near(3.0, CDbl(r.element_centroid_from_origin(r.element_centroid_from_origin.Count - 2)) + 0.05, 0.000000001)
        ' A segment whose load type is left at none is taken as a full-width UDL.
        seg.load_type = EC_slab_PIM.en_load_type.none
        pim.LoadSegments = {udl, seg}
        Assert.Equal(r.UF_max, pim(en_longShearMeth.mk).UF_max)
    End Sub

    <Fact>
    Public Sub CS_moment_and_shear_of_the_deck()
        Dim UF As Double
        ss.EC_CS_slab_Moment_resist_Cross_section(1.0, 4, 3, 8, 10, UF)
        Assert.Equal(0.5, UF)
        Dim fbv, VbRd As Double
        ' lambda_w = 0.9417 falls in the middle band: fbv = 0.48*350/lambda_w
        ss.EC_CS_slab_Shear_resist_Cross_section(50, 60, 300, 0.9, 70, 1, 28.4777, 350, 210000, en_EC_metal_sheet_stiffening_at_support.web_without_stiffening, fbv, VbRd, UF, strix, rslt)
        Near(178.402143, fbv, 0.000001)
        Near(56.9554786, VbRd, 0.000001)
        Near(0.5, UF, 0.00001)
        ' Stiffened web, lambda_w = 1.6950 > 0.83: fbv = 0.48*350/lambda_w
        ss.EC_CS_slab_Shear_resist_Cross_section(50, 60, 300, 0.5, 70, 1, 28.4777, 350, 210000, en_EC_metal_sheet_stiffening_at_support.web_with_stiffening_at_support, fbv, VbRd, UF, strix, rslt)
        Near(99.1123017, fbv, 0.000001)
    End Sub

    <Fact>
    Public Sub CS_shear_moment_interaction_only_at_high_shear()
        Dim VbRd, UF As Double, reason As String = ""
        ' 45.5643829 is 0.8 × the VbRd of 56.9554786 from the previous test, so shear is high and
        ' the interaction is worked out.
        ss.EC_CS_slab_Shear_Moment_Interaction(50, 60, 0.9, 70, 1, 350, 210000, en_EC_metal_sheet_stiffening_at_support.web_without_stiffening, 300, 45.5643829, 2, 4, 5, 10, VbRd, UF, reason, strix)
        Near(0.68, UF, 0.000001)
        ' 20 is about 0.35 VbRd, low enough for the check to be skipped with UF 0 and a reason
        ' string.
        ss.EC_CS_slab_Shear_Moment_Interaction(50, 60, 0.9, 70, 1, 350, 210000, en_EC_metal_sheet_stiffening_at_support.web_without_stiffening, 300, 20, 2, 4, 5, 10, VbRd, UF, reason, strix)
        Assert.Equal(0.0, UF)
        Assert.Equal("Low shear. Check not required.", reason)
    End Sub

    <Fact>
    Public Sub CS_web_crushing_calculated_test_and_limits()
        Dim Pw As Double = 0, Rcalc, Rtest, UFc, UFt As Double, fail As Boolean, reason As String = ""
        ' Pw goes in as 0 and comes back equal to Rcalc.
        ss.EC_CS_slab_crushing_crippling_buckling_resist_Cross_section(10000, 6000, 4000, 0.003, 0.0009, 0.15, 0.05, 1, 1, 0, Pw, 0.05, 70, 0.1, 350000000.0, 210000000000.0, Rcalc, Rtest, fail, reason, UFc, UFt, strix)
        Near(16569.6262, Rcalc, 0.001)
        Assert.Equal(Rcalc, Pw)
        Assert.False(fail)
        ' Two spans, beta_V = 0.25: l_a = (0.1 + 0.01)/2 = 0.055 between s_s and 10 mm.
        Pw = 0
        ss.EC_CS_slab_crushing_crippling_buckling_resist_Cross_section(10000, 5000, 3000, 0.003, 0.0009, 0.15, 0.05, 1, 2, 0, Pw, 0.05, 70, 0.1, 350000000.0, 210000000000.0, Rcalc, Rtest, fail, reason, UFc, UFt, strix)
        Near(54772.69996, Rcalc, 0.001)
        Pw = 5000
        ' With Pw = 5000 and 40 in place of 70, fail is set, Rcalc is 0 and UFt = 10000 / 5000 =
        ' 2.
        ss.EC_CS_slab_crushing_crippling_buckling_resist_Cross_section(10000, 6000, 4000, 0.003, 0.0009, 0.15, 0.05, 1, 1, 0, Pw, 0.05, 40, 0.1, 350000000.0, 210000000000.0, Rcalc, Rtest, fail, reason, UFc, UFt, strix)
        Assert.True(fail)
        Assert.Equal(2.0, UFt)
        Assert.Equal(0.0, Rcalc)
        ' NaN for Pw and coeff means no test value: Pw takes the calculated resistance.
        Pw = Double.NaN
        ss.EC_CS_slab_crushing_crippling_buckling_resist_Cross_section(10000, 6000, 4000, 0.003, 0.0009, 0.15, 0.05, 1, 1, Double.NaN, Pw, 0.05, 70, 0.1, 350000000.0, 210000000000.0, Rcalc, Rtest, fail, reason, UFc, UFt, strix)
        ' −99999 is the Rtest value reported when there is no test resistance.
        Assert.Equal(-99999.0, Rtest)
        Near(16569.6262, Pw, 0.001)
    End Sub

    <Fact>
    Public Sub CS_web_crushing_and_moment_interaction_both_versions()
        Dim UF, UF1, UF2, R1, R2, Mr1, Mr2 As Double
        ss.EC_CS_slab_Web_Crushing_and_Moment_Interaction(6, 5, 3, 2, 10, 10, UF, UF1, UF2, R1, R2, strix, Mr1, Mr2)
        Near(0.88, UF1, 0.0000001)
        Near(0.88, UF, 0.0000001)
        ' The optional arguments change the first resistance: Mr1 = 7.5 = 6 × 1.25, Mr2 and UF2
        ' are 0, and UF falls to 0.8.
        ss.EC_CS_slab_Web_Crushing_and_Moment_Interaction(6, 5, 3, 20, 10, 10, UF, UF1, UF2, R1, R2, strix, Mr1, Mr2, True, -1, 1.25, 1)
        Near(7.5, Mr1, 0.0000001)
        Assert.Equal(0.0, Mr2)
        Assert.Equal(0.0, UF2)
        Near(0.8, UF, 0.0000001)
    End Sub

    <Fact>
    Public Sub NS_shear_adds_deck_contribution()
        Dim VRdc, UF As Double
        ss.EC_NS_slab_Shear_resist_Cross_section(0.15, 0.3, 0.1, 0.0005, 1.5, 30000000.0, 19143.39, VRdc, UF, strix, rslt, 1000)
        ' VRdc is exactly twice the 19143.39 design shear, hence UF 0.5. d = 0.1 m gives 1 +
        ' √(200/100) = 2.41, which is capped at k = 2.
        Near(38286.79, VRdc, 0.01)
        Near(0.5, UF, 0.00001)
        Assert.Equal(2.0, rslt.EC_NS_slab_Shear_resist_Cross_section.k)
        ' Without tension steel the minimum shear value governs.
        ss.EC_NS_slab_Shear_resist_Cross_section(0.15, 0.3, 0.1, 0, 1.5, 30000000.0, 1, VRdc, UF, strix, rslt, 0)
        Near(27110.883, VRdc, 0.01)
    End Sub

    <Fact>
    Public Sub NS_shear_with_bars_sums_three_parts()
        Dim VRdc, UF As Double
        ss.EC_NS_slab_Shear_resist_Cross_section_WithBars(112, 300, 150, 60, 0.9, 350, 130, 25, 8, 193, 40, 200, 1.5, 30000000.0, 1000, VRdc, UF, strix, rslt)
        Dim r = rslt.EC_NS_slab_Shear_resist_Cross_section
        ' The total is the sum of the concrete, mesh and deck parts stored in rslt, and UF uses
        ' the design shear of 1000.
        Near(r.V_Rdc + r.V_Rdc_mesh + r.VRd_p, VRdc, 0.000001)
        ' bw = 1000/300*150*40/60 = 333.3; dp = 90
        Near(333.33333, r.bw, 0.00001)
        Near(90, r.dp_mm, 0.0000001)
        Near(29, r.dp_mm_mesh, 0.0000001)
        Near(1000 / VRdc, UF, 0.0000001)
    End Sub

    <Fact>
    Public Sub NS_longitudinal_shear_anchorage_and_mk()
        Dim V1, V2 As Double
        ss.EC_NS_slab_Longitudinal_shear(1, True, 60, 19, 150, 0.9, 350, 30, 450, 1.25, 33000, 0.1, 200, 0.1, 0.0015, 0.305, 1.0, V1, V2, rslt)
        Near(16458.75, rslt.EC_NS_slab_Longitudinal_shear.P_pbRd, 0.001)
        Near(0.0866885246, V1, 0.0000000001)
        Near(0.032, V2, 0.0000000001)
        ss.EC_NS_slab_Longitudinal_shear(1, False, 60, 19, 150, 0.9, 350, 30, 450, 1.25, 33000, 0.1, 200, 0.1, 0.0015, 0.305, 1.0, V1, V2, rslt)
        ' With the anchorage flag off, the deck anchorage resistance P_pbRd is 0.
        Assert.Equal(0.0, rslt.EC_NS_slab_Longitudinal_shear.P_pbRd)
    End Sub

    <Fact>
    Public Sub NS_punching_shear_control_perimeter_governs()
        Dim VRd, UF As Double
        ss.EC_NS_slab_Punching_shear(18215.154, 0.06, 0.13, 0.1, 0.1, 0.1, 0.0002, 0.0002, 30000000.0, 1.5, VRd, UF, strix, rslt)
        ' VRd is twice the 18215.154 design shear, hence UF 0.5.
        Near(36430.308, VRd, 0.01)
        Near(0.5, UF, 0.000001)
        Near(147840, rslt.EC_NS_slab_Punch_shear.nu_Rdmax * 0.4 * 0.07, 0.01)
    End Sub

    <Fact>
    Public Sub SLS_interaction_at_internal_support()
        Dim UF, UF1, UF2 As Double
        ss.EC_SLS_slab_interaction_at_internal_support(4.5, 4.5, 1, 1, 10, 10, UF, UF1, UF2, strix)
        Near(0.8, UF1, 0.0000001)
        Near(0.8, UF, 0.0000001)
        ' UF follows the larger of the two ratios, UF1 = 0.8 against UF2 ≈ 0.178.
        Near(0.2 / 1.125, UF2, 0.0000001)
    End Sub

End Class
