Imports pelnoRo.lorvaraEurocodeLibrary
Imports pelnoRo.lorvaraEurocodeSupportCalcs
Imports pelnoRo.lorvaraEurocodeTypes.beam.types
Imports pelnoRo.lorvaraEurocodeTypes.common.types

''' <summary>
''' Each test drives EC_section_check or EC_member_check with hand-worked inputs. xUnit builds a new
''' instance for every test, so sc, mc, strix and outData start fresh in each test but are shared by
''' the calls inside one test.
''' </summary>
Public Class SectionAndMemberTests

    Private ReadOnly sc As New EC_section_check
    Private ReadOnly mc As New EC_member_check
    Private strix As String = ""
    Private outData As New ArrayList

    Private Shared Sub Near(expected As Double, actual As Double, tol As Double)
        SupportCalcsTests.Near(expected, actual, tol)
    End Sub

    <Theory>
    <InlineData(20.0, 345.0, 470.0)>
    <InlineData(40.0, 345.0, 470.0)>
    <InlineData(2.0, 355.0, 510.0)>
    <InlineData(120.0, 295.0, 450.0)>
    Public Sub CalcStrength_UK_bands_by_thickness(t As Double, fyExp As Double, fuExp As Double)
        ' t = 20 and t = 40 both give 345/470, so they lie in one thickness band, while 2 mm and
        ' 120 mm fall in the bands on either side.
        Dim fy, fu As Double, fail As Boolean
        sc.CalcStrength(en_EC_NADs.NAD_UK, t, en_EC_SectionTypeForStrength.none, en_ENStandard.none, en_EC_steelGrades.S355, fy, fu, fail, strix)
        Assert.Equal(fyExp, fy)
        Assert.Equal(fuExp, fu)
        Assert.False(fail)
        ' strix starts empty in each test, so the heading can only have come from this call.
        Assert.Contains("Material properties", strix)
    End Sub

    <Fact>
    Public Sub CalcStrength_generic_annex_branches()
        ' Outputs are seeded with −1 so the asserts show which ones each call sets. 50 mm S275
        ' under the generic annex gives 255/410, and the 41 mm hollow-section case sets fy to NaN.
        Dim fy As Double = -1, fu As Double = -1, fail As Boolean
        sc.CalcStrength(en_EC_NADs.GenericEC, 50, en_EC_SectionTypeForStrength.hot_rolled_structural_steel, en_ENStandard.EN10025_2, en_EC_steelGrades.S275, fy, fu, fail, strix)
        Assert.Equal(255.0, fy)
        Assert.Equal(410.0, fu)
        sc.CalcStrength(en_EC_NADs.GenericEC, 41, en_EC_SectionTypeForStrength.structural_hollow_sections, en_ENStandard.EN10219_1, en_EC_steelGrades.S235_H, fy, fu, fail, strix)
        Assert.True(Double.IsNaN(fy))
        ' Reseeding with 1 and 2 shows that an 81 mm thickness sets fail and leaves fy as it was,
        ' instead of writing NaN.
        fy = 1 : fu = 2
        sc.CalcStrength(en_EC_NADs.GenericEC, 81, en_EC_SectionTypeForStrength.hot_rolled_structural_steel, en_ENStandard.EN10025_2, en_EC_steelGrades.S275, fy, fu, fail, strix)
        Assert.True(fail)
        Assert.Equal(1.0, fy)
        sc.CalcStrength(en_EC_NADs.NAD_UK, 2, en_EC_SectionTypeForStrength.none, en_ENStandard.none, en_EC_steelGrades.S450, fy, fu, fail, strix)
        Assert.True(Double.IsNaN(fu))
    End Sub

    <Theory>
    <InlineData(en_EC_SectClassification_SectPartType.Outstand_Flanges, en_EC_SectClassification_Part.none, 8.0, 0.0, en_EC_SectClassification_Class.CLASS2)>
    <InlineData(en_EC_SectClassification_SectPartType.Outstand_Flanges, en_EC_SectClassification_Part.none, 12.0, 0.0, en_EC_SectClassification_Class.CLASS4)>
    <InlineData(en_EC_SectClassification_SectPartType.Internal_compression_parts, en_EC_SectClassification_Part.Part_subject_to_compression, 33.0, 0.0, en_EC_SectClassification_Class.CLASS3)>
    <InlineData(en_EC_SectClassification_SectPartType.Internal_compression_parts, en_EC_SectClassification_Part.Part_subject_to_bending_and_compression, 60.0, 0.5, en_EC_SectClassification_Class.CLASS2)>
    <InlineData(en_EC_SectClassification_SectPartType.Internal_compression_parts, en_EC_SectClassification_Part.Part_subject_to_bending_and_compression, 40.0, 1.0, en_EC_SectClassification_Class.CLASS3)>
    <InlineData(en_EC_SectClassification_SectPartType.Internal_compression_parts, en_EC_SectClassification_Part.Part_subject_to_bending, 60.0, 0.0, en_EC_SectClassification_Class.CLASS2)>
    <InlineData(en_EC_SectClassification_SectPartType.Internal_compression_parts, en_EC_SectClassification_Part.Part_subject_to_bending, 110.0, 0.0, en_EC_SectClassification_Class.CLASS4)>
    Public Sub Classify_limits_at_fy355(part As en_EC_SectClassification_SectPartType, kind As en_EC_SectClassification_Part, ct As Double, alpha As Double, expected As en_EC_SectClassification_Class)
        ' epsilon = 0.8136: outstand 7.32/8.14/11.39; compression 26.8/30.9/34.2;
        ' bending and compression alpha 0.5 gives 58.6/67.5, alpha 1 gives 26.9/30.9; bending 58.6/67.5/100.9.
        Dim cls As en_EC_SectClassification_Class
        ' t is 1, so ct is read as the c/t ratio itself. alpha is varied only in the
        ' bending-and-compression rows, where 0.5 and 1 give different limits.
        sc.Classify(part, kind, ct, 1, alpha, 355, cls, strix)
        Assert.Equal(expected, cls)
    End Sub

    <Fact>
    Public Sub BendingMomentCheck_low_and_high_shear()
        ' Av = max(5000 - 1500 - 1500 + 220, 280*6) = 2220, VcRd = 2220*275/sqrt(3) = 352472.3
        Dim MRd, UF, VcRd, UFs As Double, high As Boolean
        ' Class 1 uses Wpl, so MRd = 500000 × 275 = 137.5e6 N·mm with gamma 1, and UF = 100e6 /
        ' 137.5e6.
        sc.BendingMomentCheck(en_EC_SectClassification_Class.CLASS1, 500000, 400000, 0, 275, 1, 100000000.0, MRd, UF, strix, en_EC_SectionShape.IorH, 100000, 5000, 300, 150, 150, 10, 6, 8, 0, 0, VcRd, UFs, high, outData)
        Near(352472.339, VcRd, 0.001)
        Assert.False(high)
        Near(137500000.0, MRd, 0.001)
        Near(100 / 137.5, UF, 0.000001)
        ' The ten shear entries come first, then UFshear.
        Assert.Equal(16, outData.Count)
        Assert.Equal(UFs, CDbl(outData(10)))
        ' VEd = 0.75 VcRd: rho = (1.5 - 1)² = 0.25 takes a quarter off fy.
        sc.BendingMomentCheck(en_EC_SectClassification_Class.CLASS3, 500000, 400000, 0, 275, 1, 0, MRd, UF, strix, en_EC_SectionShape.IorH, 0.75 * 352472.33934, 5000, 300, 150, 150, 10, 6, 8, 0, 0, VcRd, UFs, high, outData)
        Assert.True(high)
        ' Class 3 uses Wel with the reduced yield strength: 400000 × (1 − 0.25) × 275 = 82.5e6
        ' N·mm. MEd is 0 here, so only MRd and the high-shear flag are checked.
        Near(82500000.0, MRd, 0.01)
    End Sub

    <Fact>
    Public Sub ShearCheck_hollow_section_and_class3()
        Dim VcRd, UF As Double
        ' r = 99 is passed with tf = 5, and outData(5) reports the radius actually used.
        sc.ShearCheck(en_EC_SectClassification_Class.CLASS1, en_EC_SectionShape.RHS, 1000, 3000, 200, 100, 100, 5, 5, 99, 0, 0, 355, 1, VcRd, UF, strix, outData)
        ' r is replaced by 1.25 tf: Av = 3000 - 500 - 500 + (5 + 6.25)*5 = 2056.25
        Assert.Equal(6.25, CDbl(outData(5)))
        Near(2056.25 * 355 / Math.Sqrt(3), VcRd, 0.001)
        ' IPE 300, S355, Class 3: Av = 2566.97, VcRd = 526.1 kN; M_Rd = Wel fy = 197.8 kNm.
        Dim MRd, UFs As Double, high As Boolean
        VcRd = 0
        sc.BendingMomentCheck(en_EC_SectClassification_Class.CLASS3, 628400, 557100, 0, 355, 1, 150000000.0, MRd, UF, strix, en_EC_SectionShape.IorH, 100000, 5380, 300, 150, 150, 10.7, 7.1, 15, 0, 0, VcRd, UFs, high, outData)
        ' Av = 5380 − 2 × 150 × 10.7 + (7.1 + 2 × 15) × 10.7 = 2566.97 mm², so VcRd = 2566.97 ×
        ' 355 / √3 = 526124 N. MRd = 557100 × 355 = 197770500 N·mm, and UF = 150e6 / 197.77e6 =
        ' 0.7585.
        Near(526124.49, VcRd, 0.01)
        Near(197770500.0, MRd, 0.01)
        Near(0.75845488, UF, 0.000001)
    End Sub

    <Fact>
    Public Sub ShearConnectors_shank_and_concrete()
        Dim PRd As Double
        ' The shank value 0.8 × 450 × π × 19² / 4 / 1.25 = 81656 N governs here. With h/d = 100/19
        ' > 4 the concrete value is 0.29 × 19² × √(30 × 33000) / 1.25 ≈ 83334 N, which is larger.
        sc.shear_connectors_strength(450, 19, 1.25, 30, 33000, 100, PRd, strix)
        Near(81656.276, PRd, 0.01)
        ' h/d = 3.5 gives alpha 0.9; fu 600 is capped at 500, so the concrete value governs.
        sc.shear_connectors_strength(600, 19, 1.25, 30, 33000, 66.5, PRd, strix)
        ' The concrete value is 0.29 × 0.9 × 19² × √(30 × 33000) / 1.25 = 74999 N. The capped
        ' shank value, 0.8 × 500 × 283.5 / 1.25 ≈ 90729 N, is larger.
        Near(74998.969, PRd, 0.01)
    End Sub

    <Fact>
    Public Sub CombinedShearAndTorsionRHS_reduces_resistance()
        Dim Av, tau, Vpl, VplT, UF As Double
        sc.CombinedShearAndTorsionRHS(100000, 2000000, 355, 2000, 200, 100, 100000, 1, Av, tau, Vpl, VplT, UF, strix, outData)
        ' Av = 2000 × 200 / (200 + 100) = 1333.33. With gamma 1 the torsion reduction is Vpl × τ√3
        ' / fy = Av × τ = 1333.33 × 10 = 13333.33, matching VplT = Vpl − 13333.33.
        Near(1333.333, Av, 0.001)
        Assert.Equal(10.0, tau)
        Near(1333.3333 * 355 / Math.Sqrt(3), Vpl, 0.01)
        Near(Vpl - 13333.333, VplT, 0.01)
        Near(100000 / VplT, UF, 0.0000001)
        Assert.Equal(12, outData.Count)
    End Sub

    <Fact>
    Public Sub CalcLTBProperties_closed_and_open_sections()
        Dim Mb, Mcr As Double
        mc.CalcLTBProperties(en_EC_LoadType.UDL_only, en_EC_Mcr_section_type.closed_section, en_EC_SectionShape.IorH, en_EC_SectClassification_Class.CLASS1,
                             0.001, 0.0008, 0, 355000000.0, 0.3, 0.01, 0.006, 0.15, 0.15, 210000000000.0, 0.00001, 6, 0.0000001, 81000000000.0, 0.0000005, 1, 0, Mb, Mcr, strix, outData)
        Near(172091.61, Mcr, 0.01)
        ' outData(0) is chi_LT: 0.40064 × Wpl fy = 0.40064 × 0.001 × 355e6 = 142227 N·m, the Mb
        ' asserted next.
        Near(0.40063959, CDbl(outData(0)), 0.0000001)
        Near(142227.053, Mb, 0.01)
        mc.CalcLTBProperties(en_EC_LoadType.UDL_only, en_EC_Mcr_section_type.general_formula, en_EC_SectionShape.IorH, en_EC_SectClassification_Class.CLASS1,
                             0.001, 0.0008, 0, 355000000.0, 0.3, 0.01, 0.006, 0.15, 0.15, 210000000000.0, 0.00001, 6, 0.0000001, 81000000000.0, 0.0000005, 1, 0, Mb, Mcr, strix, outData)
        ' For the same inputs, the general formula gives a higher Mcr than the closed-section
        ' route; only Mcr is checked.
        Near(182463.025, Mcr, 0.01)
        ' A stocky 0.5 m member: chi_LT is capped at 1.0, so Mb = Wpl fy.
        mc.CalcLTBProperties(en_EC_LoadType.UDL_only, en_EC_Mcr_section_type.general_formula, en_EC_SectionShape.IorH, en_EC_SectClassification_Class.CLASS1,
                             0.001, 0.0008, 0, 355000000.0, 0.3, 0.01, 0.006, 0.15, 0.15, 210000000000.0, 0.00001, 0.5, 0.0000001, 81000000000.0, 0.0000005, 1, 0, Mb, Mcr, strix, outData)
        Near(355000.0, Mb, 0.001)
        mc.CalcLTBProperties(en_EC_LoadType.none, en_EC_Mcr_section_type.closed_section, en_EC_SectionShape.IorH, en_EC_SectClassification_Class.CLASS1,
                             0.001, 0.0008, 0, 355000000.0, 0.3, 0.01, 0.006, 0.15, 0.15, 210000000000.0, 0.00001, 6, 0.0000001, 81000000000.0, 0.0000005, 1, 0, Mb, Mcr, strix, outData)
        ' Load type none is the only change from the first call, and it leaves Mcr at 0.
        Assert.Equal(0.0, Mcr)
    End Sub

    <Fact>
    Public Sub CalcCombinedLTBAndTorsion_without_torque_is_plain_LTB()
        Dim UF1, UF2, phi, phi2, MyT, Mycr, MbRd As Double
        ' MEd is half of the plain-LTB Mb of 142227.06 and every torsion input is 0. So UF1 = 0.5,
        ' and UF2 is MEd over Wpl fy = 355000.
        mc.CalcCombinedLTBAndTorsion(en_EC_LoadType.UDL_only, en_EC_Mcr_section_type.closed_section, en_EC_SectionShape.IorH, en_EC_SectClassification_Class.CLASS1,
                                     71113.53, 0.001, 0.0008, 0, 0.0002, 0.0001, 0, 355000000.0, 1, 1, 0.3, 0.01, 0.006, 0.15, 0.15,
                                     210000000000.0, 0.00001, 6, 0.0000001, 81000000000.0, 0.0000005, 0, 0, 0, 0, UF1, UF2, strix, phi, phi2, MyT, Mycr, MbRd, outData)
        Near(142227.053, MbRd, 0.01)
        Near(0.5, UF1, 0.000001)
        Near(71113.53 / 355000.0, UF2, 0.000001)
        Assert.Equal(0.0, phi2)
    End Sub

    <Fact>
    Public Sub CalcEffectiveWidthOfSlab_ramps_near_supports()
        Dim b1, b2, bfull As Double
        ' Positions 1.5 and 10.5 lie symmetric about 6 and return the same b1, while position 6
        ' returns the full width 2.7.
        mc.CalcEffectiveWidthOfSlab(8, 12, 2.4, 4, 1.5, b1, b2, bfull, strix)
        Near(1.08, b1, 0.0000001)
        Near(1.3125, b2, 0.0000001)
        mc.CalcEffectiveWidthOfSlab(8, 12, 2.4, 4, 6, b1, b2, bfull, strix)
        Near(2.7, bfull, 0.0000001)
        mc.CalcEffectiveWidthOfSlab(8, 12, 2.4, 4, 10.5, b1, b2, bfull, strix)
        Near(1.08, b1, 0.0000001)
    End Sub

    <Fact>
    Public Sub CalcPlasticMomentResistOfCompositeASB_lesser_force_governs()
        Dim Nc1, Nc2, Nc As Double
        mc.CalcPlasticMomentResistOfCompositeASB(0.13, 0.06, 3, 3, 2.0, 0.15, 0.01, 0.3, 0.008, 0.006, 6, 0, 30000000.0, 1.5, 12, Nc1, Nc2, outData, Nc, strix)
        ' Nc1 = 0.85 × (30e6 / 1.5) × 1.5 × (0.13 − 0.06) = 1785000 N, with the 1.5 m width
        ' reported in outData(1). Nc2 is smaller, so Nc takes it.
        Near(1785000, Nc1, 0.01)
        Near(1478400, Nc2, 0.01)
        Assert.Equal(Nc2, Nc)
        Near(1.5, CDbl(outData(1)), 0.0000001)
        Assert.Equal(0.0, CDbl(outData(3)))
    End Sub

    <Fact>
    Public Sub CalcTransverseReinforcementRatio_defaults_Ds_to_hf()
        Dim b1, b2, UF, ratio As Double
        mc.CalcTransverseReinforcementRatio(8, 12, 30000000.0, 500000000.0, 355000000.0, 0, 1.15, 1.5, 0.13, 3, 3, 6, b1, b2, UF, ratio, strix, outData)
        Near(0.00063357258, ratio, 0.0000000001)
        ' nu = 0.6 (1 - 30/250) = 0.528
        Near(1.00787435, UF, 0.000001)
        Near(0.00087635609, CDbl(outData(0)), 0.0000000001)
    End Sub

    <Fact>
    Public Sub Utils_interpolation_and_extremes()
        Dim u As New lorvara_cls_utils
        Dim X As Double = -1
        ' 15 lies between 10 and 20 and gives 250. 25 and −5 lie outside the table and clamp to
        ' the end values 300 and 100, and the Object-array form is accepted too.
        u.SimpleInterpolation(15, New Double() {0, 10, 20}, New Double() {100, 200, 300}, X)
        Assert.Equal(250.0, X)
        u.SimpleInterpolation(25, New Double() {0, 10, 20}, New Double() {100, 200, 300}, X)
        Assert.Equal(300.0, X)
        u.SimpleInterpolation(-5, New Object() {0, 10, 20}, New Object() {100, 200, 300}, X)
        Assert.Equal(100.0, X)
        Dim i As Integer
        ' The index returned through i is 1-based: −2.0 is the second argument.
        Assert.Equal(-2.0, u.MIN5(i, 3.0, -2.0, 5.0, 1.0, 0.0))
        Assert.Equal(2, i)
        Assert.Equal(5.0, u.MAX3(i, 3.0, 5.0))
        Dim arr() As Double = {4, -1, 7, 2}
        Assert.Equal(7.0, u.get_maximum_of_array(arr))
        ' Given 2 and 3, the search covers only zero-based positions 2 to 3, which hold 7 and 2.
        Assert.Equal(2.0, u.get_minimum_of_array(arr, 2, 3))
        Assert.Equal(-1.0, u.get_minimum_of_arrayList(New ArrayList From {4.0, -1.0, 7.0}))
    End Sub

End Class
