Imports pelnoRo.lorvaraEurocodeLibrary
Imports pelnoRo.lorvaraEurocodeLibrary.EC_slab_member_check
Imports pelnoRo.lorvaraEurocodeTypes.beam.types
Imports pelnoRo.lorvaraEurocodeTypes.common.types
Imports pelnoRo.lorvaraEurocodeTypes.slab.types

' Uses the library as an outside caller: a steel beam check and a composite slab analysed by
' the partial-interaction method, printing the step-by-step text and the results.
Module Program

    ''' <summary>
    ''' Main runs two independent jobs. The steel chain passes CalcStrength's fy (N/mm²) to
    ''' Classify, then to BendingMomentCheck and CalcLTBProperties as fy × 1e6, because those calls
    ''' work in N and m. The slab analysis needs none of the steel results.
    ''' </summary>
    Sub Main()
        ' The same strix and outData are handed to every steel call, and strix is printed ahead of
        ' the results.
        Dim strix As String = ""
        Dim outData As New ArrayList

        ' Steel beam: 305x165 UB-like section in S355, 6 m span, UDL.
        Dim section As New EC_section_check
        Dim fy, fu As Double, fail As Boolean
        section.CalcStrength(en_EC_NADs.NAD_UK, 10.2, en_EC_SectionTypeForStrength.hot_rolled_structural_steel, en_ENStandard.EN10025_2, en_EC_steelGrades.S355, fy, fu, fail, strix)
        Dim cls As en_EC_SectClassification_Class
        ' The tests pass c/t with t = 1, so here the ratio is 66.6/10.2 ≈ 6.5. 10.2 is the same
        ' flange thickness given to CalcStrength, and 0.0102 is that thickness in metres in the
        ' calls below.
        section.Classify(en_EC_SectClassification_SectPartType.Outstand_Flanges, en_EC_SectClassification_Part.none, 66.6, 10.2, 0, fy, cls, strix)
        Dim MRd, UFm, VcRd, UFv As Double, highShear As Boolean
        ' MEd is 150000 N·m and VEd 100000 N. With the tests' shear-area formula, Av = 0.00688 −
        ' 2(0.1649)(0.0102) + (0.006 + 2 × 0.0089)(0.0102) ≈ 0.003759 m², larger than hw·tw =
        ' 0.2902 × 0.006 ≈ 0.001741 m², so with gamma 1 VcRd = 0.003759 fy / √3.
        section.BendingMomentCheck(cls, 0.000646, 0.00056, 0, fy * 1000000.0, 1.0, 150000.0, MRd, UFm, strix, en_EC_SectionShape.IorH, 100000.0, 0.00688, 0.3106, 0.1649, 0.1649, 0.0102, 0.006, 0.0089, 0, 0, VcRd, UFv, highShear, outData)
        Dim member As New EC_member_check
        Dim Mb, Mcr As Double
        member.CalcLTBProperties(en_EC_LoadType.UDL_only, en_EC_Mcr_section_type.general_formula, en_EC_SectionShape.IorH, cls, 0.000646, 0.00056, 0, fy * 1000000.0, 0.3106, 0.0102, 0.006, 0.1649, 0.1649, 210000000000.0, 0.00000763, 6, 0.000000165, 81000000000.0, 0.000000342, 1.0, 0, Mb, Mcr, strix, outData)

        ' Composite slab: 3 m span, 130 mm slab on a 60 mm deck, 5 kN/m² UDL.
        Dim seg As New EC_slab_PIM.pim_point_indx
        ReDim seg.pt(1)
        seg.pt(0).coord = 0 : seg.pt(0).load_value = 5 : seg.pt(0).type = EC_slab_PIM.pim_pttype.ptStart
        seg.pt(1).coord = 3 : seg.pt(1).load_value = 5 : seg.pt(1).type = EC_slab_PIM.pim_pttype.ptEnd
        seg.load_type = EC_slab_PIM.en_load_type.full_UDL
        Dim pim As New EC_slab_PIM With {
            .LoadSegments = {seg}, .slab_span = 3, .depth_of_concrete_above_ribs = 0.07, .depth_of_deck = 0.06,
            .Ape_effective_area_of_steel_sect = 0.001, .fypd = 350000, .fcd = 20000, .tau_uRd = 200,
            .deck_PNA_dist_from_bottom_of_deck = 0.03, .deck_ENA_dist_from_bottom_of_deck = 0.03,
            .Mpa_design_plastic_resist_moment_eff_sect = 5, .youngMod = 210000000.0, .Imajor = 0.000002}
        Dim full = pim(en_longShearMeth.mk)
        Dim partialInteraction = pim(en_longShearMeth.PartialInteraction)

        Console.WriteLine(strix)
        Console.WriteLine("Steel beam: fy = {0} N/mm2, flange class {1}", fy, cls)
        Console.WriteLine("  M_Rd = {0:F1} kNm, UF bending = {1:F3}, V_cRd = {2:F1} kN, UF shear = {3:F3}", MRd / 1000, UFm, VcRd / 1000, UFv)
        ' 150000 / Mb is the lateral-torsional utilisation for the same 150 kNm design moment used
        ' in the bending check.
        Console.WriteLine("  Mcr = {0:F1} kNm, Mb_Rd = {1:F1} kNm, UF LTB = {2:F3}", Mcr / 1000, Mb / 1000, 150000.0 / Mb)
        Console.WriteLine("Composite slab (3 m, 5 kN/m2):")
        Console.WriteLine("  full interaction:    UF max = {0:F3} at element {1}", full.UF_max, full.UF_max_indx)
        Console.WriteLine("  partial interaction: UF max = {0:F3} at element {1}", partialInteraction.UF_max, partialInteraction.UF_max_indx)
        ' Entry 0 of the result arrays is the left support, so V_des(0) = 5 × 3 / 2 = 7.5 kN.
        ' Elements 5 and 6 mirror each other about midspan, so this prints the midspan deflection
        ' of about 12.46 mm.
        Console.WriteLine("  end shear = {0:F2} kN, max deflection = {1:F2} mm", full.V_des(0), full.deflection(6) * 1000)
    End Sub

End Module
