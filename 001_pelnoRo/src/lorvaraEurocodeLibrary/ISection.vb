Imports pelnoRo.lorvaraEurocodeTypes.beam.types
Imports pelnoRo.lorvaraEurocodeTypes.common.types
Imports System.Collections

Namespace lorvaraEurocodeLibrary
    ''' <summary>
    ''' Represents a cross-section.
    ''' </summary>
    Public Interface ISection
        ''' <summary>
        ''' Determines the classification of the section.
        ''' </summary>
        ''' <param name="SectPartType"></param>
        ''' <param name="SectPart"></param>
        ''' <param name="c"></param>
        ''' <param name="t"></param>
        ''' <param name="alpha"></param>
        ''' <param name="fy"></param>
        ''' <param name="sectClass"></param>
        ''' <param name="strix"></param>
        ''' <remarks></remarks>
        Sub Classify(ByVal SectPartType As en_EC_SectClassification_SectPartType, ByVal SectPart As en_EC_SectClassification_Part, ByVal c As Double, ByVal t As Double, ByVal alpha As Double, ByVal fy As Double, ByRef sectClass As en_EC_SectClassification_Class, ByRef strix As String)
        ''' <summary>
        ''' Calculates the yield strength (small t up to 40mm for S235, S275, for 355 where t below 16mm) and tensile strength of steel members according to EN 1993-1-1 EN 10025-1.
        ''' </summary>
        ''' <param name="NAD"></param>
        ''' <param name="t">The section thickness in mm.</param>
        ''' <param name="SectType"></param>
        ''' <param name="Standard"></param>
        ''' <param name="SteelGrade"></param>
        ''' <param name="fy">The yield strength.</param>
        ''' <param name="fu">The tensile strength.</param>
        ''' <param name="FAIL"></param>
        ''' <param name="strix"></param>
        Sub CalcStrength(ByVal NAD As en_EC_NADs, ByVal t As Double, ByVal SectType As en_EC_SectionTypeForStrength, ByVal Standard As en_ENStandard, ByVal SteelGrade As en_EC_steelGrades, ByRef fy As Double, ByRef fu As Double, ByRef FAIL As Boolean, ByRef strix As String)
        ''' <summary>
        ''' This subroutine performs calculations based on an initially declared lorvaraEurocodeBeam object.
        ''' </summary>
        ''' <param name="SectClass">A value from the en_EC_SectClassification_Class list</param>
        ''' <param name="Wpl">Elastic Section Modulus for the Y-Y Axis in cm3, or mm3 when non-girder 'section' sect types 3 and 4 are investigated.</param>
        ''' <param name="Wel_min">Elastic Section Modulus for the Y-Y Axis in cm3, or mm3 when non-girder 'section' sect types 3 and 4 are investigated.</param>
        ''' <param name="Weff_min">Elastic Section Modulus for the Y-Y Axis in cm3, or mm3 when non-girder 'section' sect types 3 and 4 are investigated.</param>
        ''' <param name="fy">Yield Strength (N/mm2) as a function of core element thickness.</param>
        ''' <param name="gamma_M">Partial factor for resistance of cross-sections.</param>
        ''' <param name="M_Ed">Bending moment design value.</param>
        ''' <param name="M_Rd">Resulting design bending moment resistance of the section.</param>
        ''' <param name="UF">Value for checking whether the section passes in bending.</param>
        ''' <param name="strix">String that holds all of the individual variable values as they are calculated.</param>
        ''' <param name="SectType"></param>
        ''' <param name="VEd">Value of the design shear force.</param>
        ''' <param name="sectAreaGross">Value of the gross cross-sectional area of the beam.</param>
        ''' <param name="sectDepth">Beam external height.</param>
        ''' <param name="bt">Average outer width of the bottom flange.</param>
        ''' <param name="bb">Average outer width of the top flange.</param>
        ''' <param name="tf">Average thickness of the flanges.</param>
        ''' <param name="tw">Average thickness of the web.</param>
        ''' <param name="r">The fillet radius of the cross-section.</param>
        ''' <param name="dbt">The root size of the welding on the top flange.</param>
        ''' <param name="dbb">The root side of the welding at the bottom flange.</param>
        ''' <param name="VcRd">Design value of shear resistance.</param>
        ''' <param name="UFshear">The shear utilization factor.</param>
        ''' <param name="isHighShear">The shear force into consideration may be too much. Check whether this is the case.</param>
        Sub BendingMomentCheck(ByVal SectClass As en_EC_SectClassification_Class, _
                                  ByVal Wpl As Double, _
                                  ByVal Wel_min As Double, _
                                  ByVal Weff_min As Double, _
                                  ByVal fy As Double, _
                                  ByVal gamma_M As Double, _
                                  ByVal M_Ed As Double, _
                                  ByRef M_Rd As Double, _
                                  ByRef UF As Double, _
                                  ByRef strix As String, _
                                  ByVal SectType As en_EC_SectionShape, _
                                  ByVal VEd As Double, _
                                  ByVal sectAreaGross As Double, _
                                  ByVal sectDepth As Double, _
                                  ByVal bt As Double, _
                                  ByVal bb As Double, _
                                  ByVal tf As Double, _
                                  ByVal tw As Double, _
                                  ByVal r As Double, _
                                  ByVal dbt As Double, _
                                  ByVal dbb As Double, _
                                  ByRef VcRd As Double, _
                                  ByRef UFshear As Double, _
                                  ByRef isHighShear As Boolean, _
                                  ByRef out_data As ArrayList)
        ''' <summary>
        ''' Performs calculations for shear of steel I-sections under section class one, two or three.
        ''' </summary>
        ''' <param name="SectClass">Determines the classification of the section. Takes values from lorvaraEurocodeTypes.beam.types.en_EC_SectClassification_Class.</param>
        ''' <param name="SectType">Enumeration that determines the type of the defined section. It takes values from the en_EC_SectionShape enumeration.</param>
        ''' <param name="VEd">Value of the design shear force.</param>
        ''' <param name="sectAreaGross">Value of the gross cross-sectional area of the beam.</param>
        ''' <param name="sectDepth">Beam external height.</param>
        ''' <param name="bt">Average outer width of the bottom flange.</param>
        ''' <param name="bb">Average outer width of the top flange.</param>
        ''' <param name="tf">Average thickness of the flanges.</param>
        ''' <param name="tw">Average thickness of the web.</param>
        ''' <param name="r">The fillet radius of the cross-section.</param>
        ''' <param name="dbt">The root size of the welding on the top flange.</param>
        ''' <param name="dbb">The root side of the welding at the bottom flange.</param>
        ''' <param name="fy">Yield Strength (N/mm2) as a function of core element thickness.</param>
        ''' <param name="gamma_M">Partial factor for resistance of cross-sections.</param>
        ''' <param name="VcRd">Design value of shear resistance.</param>
        ''' <param name="UF">The utilization factor to be compared with the design shear force in an external routine.</param>
        ''' <param name="strix">The output string.</param>
        ''' <remarks>Values of sectClass less than 1 or bigger than 3 are ignored. Non-class-3, -2, -1 sections can be considered as class 3.</remarks>
        Sub ShearCheck(ByVal SectClass As en_EC_SectClassification_Class, _
                                 ByVal SectType As en_EC_SectionShape, _
                                 ByVal VEd As Double, _
                                 ByVal sectAreaGross As Double, _
                                 ByVal sectDepth As Double, _
                                 ByVal bt As Double, _
                                 ByVal bb As Double, _
                                 ByVal tf As Double, _
                                 ByVal tw As Double, _
                                 ByVal r As Double, _
                                 ByVal dbt As Double, _
                                 ByVal dbb As Double, _
                                 ByVal fy As Double, _
                                 ByVal gamma_M As Double, _
                                 ByRef VcRd As Double, _
                                 ByRef UF As Double, _
                                 ByRef strix As String, _
                                 ByRef out_data As ArrayList)
    End Interface
End Namespace
