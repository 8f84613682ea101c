Imports pelnoRo.lorvaraEurocodeSupportCalcs
Imports pelnoRo.lorvaraEurocodeTypes.beam.types
Imports System.Collections
Namespace lorvaraEurocodeLibrary
    ''' <summary>
    ''' Represents a beam member (column member may be included in the future).
    ''' </summary>
    Public Interface IMember
        ''' <summary>
        ''' Checks lateral torsional buckling.
        ''' </summary>
        ''' <param name="LTB_coeff">The load type.</param>
        ''' <param name="Mcr_equat_type">To be checked wheteher this can be omitted.</param>
        ''' <param name="SectShape">The section shape.</param>
        ''' <param name="SectClass">The classification of the considered section.</param>
        ''' <param name="Wply">The plastic section modulus against the major axis.</param>
        ''' <param name="Wely">The elastic corss-section modulus against the major axis.</param>
        ''' <param name="Weffy">The effective corss-section modulus against the major axis.</param>
        ''' <param name="fy">The characteristic (limit) yield strength.</param>
        ''' <param name="sectDepth">The section depth.</param>
        ''' <param name="tf">The average thickness of the flanges.</param>
        ''' <param name="tw">The average thickness of the web.</param>
        ''' <param name="bt">The average width of top flange.</param>
        ''' <param name="bb">The average width of the bottom flange.</param>
        ''' <param name="E">The youngs modulus.</param>
        ''' <param name="Iz">The second moment of area about the minor axis.</param>
        ''' <param name="L">The length of the member.</param>
        ''' <param name="Iw">The sectorial moment if inertia of the cross-section with respect to the shear centre.</param>
        ''' <param name="G">The shear modulus.</param>
        ''' <param name="It">The torsional constant.</param>
        ''' <param name="gamma_M1">Partial factor for resistance of members to instability.</param>
        ''' <param name="shearCentrCtrlBtmFlange"></param>
        ''' <param name="Mb">Buckling resistance moment.</param>
        ''' <param name="Mcr">The elastic critical moment for lateral-torsional buckling.</param>
        ''' <param name="strix">The step-by step calculation of this method.</param>
        ''' <remarks>To be moved to the interface of ICrsSc.</remarks>
        Sub CalcLTBProperties(ByVal LTB_coeff As en_EC_LoadType, ByVal Mcr_equat_type As en_EC_Mcr_section_type, ByVal SectShape As en_EC_SectionShape, ByVal SectClass As en_EC_SectClassification_Class, ByVal Wply As Double, ByVal Wely As Double, ByVal Weffy As Double, ByVal fy As Double, ByVal sectDepth As Double, ByVal tf As Double, ByVal tw As Double, ByVal bt As Double, ByVal bb As Double, ByVal E As Double, ByVal Iz As Double, ByVal L As Double, ByVal Iw As Double, ByVal G As Double, ByVal It As Double, ByVal gamma_M1 As Double, ByVal shearCentrCtrlBtmFlange As Double, ByRef Mb As Double, ByRef Mcr As Double, ByRef strix As String, ByRef out_data As ArrayList, Optional ByVal tp As Double = -1, Optional ByVal bp As Double = -1)
        ''' <summary>
        ''' Calculates the effective width of the slab.
        ''' </summary>
        ''' <param name="n_th">The count of unique spans, irrelevant of how many of them exist.</param>
        ''' <param name="SPAN">The length of the beam.</param>
        ''' <param name="BS1">The bounding slab width to the left.</param>
        ''' <param name="BS2">The bounding slab width to the right.</param>
        ''' <param name="x_coord">The distance from the left support.</param>
        ''' <param name="beff1">The effective width on the left of the shear centre on the top of the flange.</param>
        ''' <param name="beff2">The effective width on the right of the shear centre on the top of the flange.</param>
        ''' <param name="beff_full">The sum of beff1 and beff2.</param>
        ''' <param name="strix">The step-by step results.</param>
        ''' <remarks>To be moved to the interface of ICrsSc.</remarks>
        Sub CalcEffectiveWidthOfSlab(ByVal n_th As Integer, ByVal SPAN As Double, ByVal BS1 As Double, ByVal BS2 As Double, ByVal x_coord As Double, ByRef beff1 As Double, ByRef beff2 As Double, ByRef beff_full As Double, ByRef strix As String)
        ''' <summary>
        ''' Check buckling resistance interaction with torsion. It's referred to lipped channel (Annex AC of the UK NA).
        ''' </summary>
        ''' <param name="load_type">The load type.</param>
        ''' <param name="Mcr_equat_type">To be checked wheteher this can be omitted.</param>
        ''' <param name="SectShape">The section shape.</param>
        ''' <param name="sectClass">The classification of the considered section.</param>
        ''' <param name="Mx">Maximum bending moment.</param>
        ''' <param name="Wply">The plastic section modulus against the major axis.</param>
        ''' <param name="Wely">The elastic corss-section modulus against the major axis.</param>
        ''' <param name="Weffy">The effective corss-section modulus against the major axis.</param>
        ''' <param name="Wplz">The plastic cross-section modulus about the minor axis.</param>
        ''' <param name="Welz">The elastic cross-section modulus about the minor axis.</param>
        ''' <param name="Weffz">The effective section modulus against the minor axis.</param>
        ''' <param name="fy">The characteristic (limit) yield strength.</param>
        ''' <param name="gamma_M1">Partial factor for resistance of members to instability.</param>
        ''' <param name="gamma_M0"></param>
        ''' <param name="sectdepth">The section depth.</param>
        ''' <param name="tf">The average thickness of the flanges.</param>
        ''' <param name="tw">The average thickness of the web.</param>
        ''' <param name="bt">The average width of top flange.</param>
        ''' <param name="bb">The average width of the bottom flange.</param>
        ''' <param name="E">The youngs modulus.</param>
        ''' <param name="Iz">The second moment of area about the minor axis.</param>
        ''' <param name="L">The length of the section.</param>
        ''' <param name="Iw">The sectorial moment if inertia of the cross-section with respect to the shear centre.</param>
        ''' <param name="G">The shear modulus.</param>
        ''' <param name="It">The torsional constant.</param>
        ''' <param name="shearCentrCtrlBtmFlange">Parameter of the lipped channel beam.</param>
        ''' <param name="MomentTorque">Maximum torque.</param>
        ''' <param name="ZyT">Second cross-sectional parameter of the given basic section.</param>
        ''' <param name="ycg">The distance of the centroid from the top flange.</param>
        ''' <param name="UF1">The utilization factor for point 6.3.2.3(2) NA of the UK annex.</param>
        ''' <param name="UF2"></param>
        ''' <param name="stri">The step-by-step calculation of this subroutine.</param>
        ''' <param name="phi"></param>
        ''' <param name="phi2"></param>
        ''' <param name="MyT"></param>
        ''' <param name="My_cr"></param>
        ''' <param name="Mb_Rd"></param>
        ''' <remarks>To be moved to the lorvaraCrsSc class.</remarks>
        Sub CalcCombinedLTBAndTorsion(ByVal load_type As en_EC_LoadType, ByVal Mcr_equat_type As en_EC_Mcr_section_type, ByVal SectShape As en_EC_SectionShape, ByVal sectClass As en_EC_SectClassification_Class, ByVal Mx As Double, ByVal Wply As Double, ByVal Wely As Double, ByVal Weffy As Double, ByVal Wplz As Double, ByVal Welz As Double, ByVal Weffz As Double, ByVal fy As Double, ByVal gamma_M0 As Double, ByVal gamma_M1 As Double, ByVal sectdepth As Double, ByVal tf As Double, ByVal tw As Double, ByVal bt As Double, ByVal bb As Double, ByVal E As Double, ByVal Iz As Double, ByVal L As Double, ByVal Iw As Double, ByVal G As Double, ByVal It As Double, ByVal shearCentrCtrlBtmFlange As Double, ByVal MomentTorque As Double, ByVal ZyT As Double, ByVal ycg As Double, ByRef UF1 As Double, ByRef UF2 As Double, ByRef stri As String, ByRef phi As Double, ByRef phi2 As Double, ByRef MyT As Double, ByRef My_cr As Double, ByRef Mb_Rd As Double, ByRef out_data As ArrayList, Optional ByVal tp As Double = -1, Optional ByVal bp As Double = -1)
        ''' <summary>
        ''' Calculates plastic resistance moment of composite ASB beam.
        ''' </summary>
        ''' <param name="depthConcreteSlab">The depth of the concrete slab.</param>
        ''' <param name="deckDepth">The total height of the steel deck used as reinforcement.</param>
        ''' <param name="BS1">The bounding slab width to the left.</param>
        ''' <param name="BS2">The bounding slab width to the right.</param>
        ''' <param name="Load_coord"></param>
        ''' <param name="bt">The average width of top flange.</param>
        ''' <param name="tf">The average thickness of the flanges.</param>
        ''' <param name="d">The clear width of the web.</param>
        ''' <param name="r">The fillet radius.</param>
        ''' <param name="tw">The average thickness of the web.</param>
        ''' <param name="x_coord">the distance from the left support of the member .</param>
        ''' <param name="fsb">The limit yield strength of the bottom side of the steel section.</param>
        ''' <param name="fck">The characteristic compressive strength of the concrete.</param>
        ''' <param name="gamma_c">The partial factor for concrete.</param>
        ''' <param name="span">The length of the section.</param>
        ''' <param name="Nc1"></param>
        ''' <param name="Nc2"></param>
        ''' <param name="Nc"></param>
        ''' <param name="strix">The step-by-step calculation of the model.</param>
        ''' <remarks>To be moved to the lorvaraCrsSc class.</remarks>
        Sub CalcPlasticMomentResistOfCompositeASB(ByVal depthConcreteSlab As Double, ByVal deckDepth As Double, ByVal BS1 As Double, ByVal BS2 As Double, ByVal Load_coord As Double, ByVal bt As Double, ByVal tf As Double, ByVal d As Double, ByVal r As Double, ByVal tw As Double, ByVal x_coord As Double, ByVal fsb As Double, ByVal fck As Double, ByVal gamma_c As Double, ByVal span As Double, ByRef Nc1 As Double, ByRef Nc2 As Double, ByRef out_data As ArrayList, ByRef Nc As Double, ByRef strix As String)
        ''' <summary>
        ''' Check the transerve reinforcement according to point 6.6.5.4(2) of EC4 1994-0.
        ''' </summary>
        ''' <param name="n_th"></param>
        ''' <param name="span">The length of the member.</param>
        ''' <param name="fck"></param>
        ''' <param name="fyrk">The characteristic yield strength of the reinforcement.</param>
        ''' <param name="fy">The yield strength.</param>
        ''' <param name="Asf">The area of the steel section. Refer to point 6.6.5.4(2) of EN 1994-1-1.</param>
        ''' <param name="gamma_s">The partial safety factor for steel.</param>
        ''' <param name="gamma_c">The partial safety factor for reinforced concrete.</param>
        ''' <param name="hf">The average thickness of the flanges.</param>
        ''' <param name="bs1">The bounding slab wdith on the left.</param>
        ''' <param name="bs2">The bounding slab width on the right.</param>
        ''' <param name="x_coord">The x-coorrdinate of the point under consideration.</param>
        ''' <param name="beff1">The effective width on the left of the shear centre on the top of the flange.</param>
        ''' <param name="beff2">The effective width on the right of the shear centre on the top of the flange.</param>
        ''' <param name="UF">The utilization factor.</param>
        ''' <param name="reinf_ratio">The reinforcement ratio.</param>
        ''' <param name="strix">The step-by-step calculation of the method.</param>
        ''' <param name="Ds"></param>
        ''' <param name="Nq"></param>
        ''' <remarks>To be moved to the iCrsSc interface.</remarks>
        Sub CalcTransverseReinforcementRatio(ByVal n_th As Integer, ByVal span As Double, ByVal fck As Double, ByVal fyrk As Double, ByVal fy As Double, ByVal Asf As Double, ByVal gamma_s As Double, ByVal gamma_c As Double, ByVal hf As Double, ByVal bs1 As Double, ByVal bs2 As Double, ByVal x_coord As Double, ByRef beff1 As Double, ByRef beff2 As Double, ByRef UF As Double, ByRef reinf_ratio As Double, ByRef strix As String, ByRef out_data As ArrayList, Optional ByVal Ds As Double = Double.MaxValue, Optional ByVal Nq As Double = Double.MaxValue)
    End Interface
End Namespace
