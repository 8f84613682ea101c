' Works out steel design strengths and section checks. Yield and ultimate strength come from
' thickness bands per grade. Plate parts are classed by width-to-thickness ratio. Bending
' resistance is reduced for high shear, shear resistance comes from a shape-dependent shear area,
' and the code also gives stud connector resistance and shear combined with torsion for
' rectangular hollow sections. Every routine returns its results through ByRef parameters and
' appends a labelled text block to the caller's strix string, so the log reads in call order. A
' typical chain feeds fy from CalcStrength into Classify, then passes the class to
' BendingMomentCheck, which runs ShearCheck itself before reducing fy. Both append values to
' out_data in a fixed positional order that readers must index by position.
Imports pelnoRo.lorvaraEurocodeTypes
Imports pelnoRo.lorvaraEurocodeTypes.common

Namespace lorvaraEurocodeLibrary
''' <summary>
''' Exposes CalcStrength, Classify, BendingMomentCheck and ShearCheck through ISection.
''' shear_connectors_strength and CombinedShearAndTorsionRHS are extra public members reached only
''' through the class itself.
''' </summary>
Public Class EC_section_check
    Implements ISection


    ''' <summary>
    ''' Branches on NAD first. The UK path ignores SectType and Standard and uses ten thickness
    ''' bands up to 400. The GenericEC path rejects t above 80 and otherwise splits only at 40. When
    ''' no branch matches, fy and fu keep whatever the caller passed in. That happens for t above
    ''' 400 on the UK path, or a grade not listed under the chosen standard. FAIL is only ever set
    ''' to True here, so the caller must start it at False.
    ''' </summary>
    Public Sub CalcStrength(ByVal NAD As types.en_EC_NADs, ByVal t As Double, ByVal SectType As beam.types.en_EC_SectionTypeForStrength, ByVal Standard As beam.types.en_ENStandard, ByVal SteelGrade As beam.types.en_EC_steelGrades, ByRef fy As Double, ByRef fu As Double, ByRef FAIL As Boolean, ByRef strix As String) Implements ISection.CalcStrength

        'Cl.3.2.1 Structural steel (Table 3.1)
        'Cl.3.2.2 Tubular sections
        Select Case NAD
            ' Each ElseIf repeats the previous upper bound as its lower bound, so a value on a
            ' boundary belongs to the lower band. For S235, t = 40 gives fy 225 while t = 40.5
            ' gives 215.
            Case types.en_EC_NADs.NAD_UK
                Select Case SteelGrade
                    Case beam.types.en_EC_steelGrades.S235
                        ' Any t at or below 3, including zero or a negative value, lands in this
                        ' first band.
                        If t <= 3 Then
                            fy = 235.0
                            fu = 360.0
                        ElseIf t > 3 And t <= 16 Then
                            fy = 235.0
                            fu = 360.0
                        ElseIf t > 16 And t <= 40 Then
                            fy = 225.0
                            fu = 360.0
                        ElseIf t > 40 And t <= 63 Then
                            fy = 215.0
                            fu = 360.0
                        ElseIf t > 63 And t <= 80 Then
                            fy = 215.0
                            fu = 360.0
                        ElseIf t > 80 And t <= 100 Then
                            fy = 215.0
                            fu = 360.0
                        ElseIf t > 100 And t <= 150 Then
                            fy = 195.0
                            fu = 350.0
                        ElseIf t > 150 And t <= 200 Then
                            fy = 185.0
                            fu = 340.0
                        ElseIf t > 200 And t <= 250 Then
                            fy = 175.0
                            fu = 340.0
                        ElseIf t > 250 And t <= 400 Then
                            fy = 165.0
                            fu = 330.0
                        End If
                    ' For S275 the thinnest band has a higher fu (430) than every thicker band
                    ' (410 and below), so fu is not monotonic across the first boundary.
                    Case beam.types.en_EC_steelGrades.S275
                        If t <= 3 Then
                            fy = 275.0
                            fu = 430.0
                        ElseIf t > 3 And t <= 16 Then
                            fy = 275.0
                            fu = 410.0
                        ElseIf t > 16 And t <= 40 Then
                            fy = 265.0
                            fu = 410.0
                        ElseIf t > 40 And t <= 63 Then
                            fy = 255.0
                            fu = 410.0
                        ElseIf t > 63 And t <= 80 Then
                            fy = 245.0
                            fu = 410.0
                        ElseIf t > 80 And t <= 100 Then
                            fy = 235.0
                            fu = 410.0
                        ElseIf t > 100 And t <= 150 Then
                            fy = 225.0
                            fu = 400.0
                        ElseIf t > 150 And t <= 200 Then
                            fy = 215.0
                            fu = 380.0
                        ElseIf t > 200 And t <= 250 Then
                            fy = 205.0
                            fu = 380.0
                        ElseIf t > 250 And t <= 400 Then
                            fy = 195.0
                            fu = 380.0
                        End If

                    ' S355 follows the same pattern: fu 510 up to t = 3, then 470 up to 100, then
                    ' 450. For example, t = 50 gives fy 335 and fu 470.
                    Case beam.types.en_EC_steelGrades.S355
                        If t <= 3 Then
                            fy = 355.0
                            fu = 510.0
                        ElseIf t > 3 And t <= 16 Then
                            fy = 355.0
                            fu = 470.0
                        ElseIf t > 16 And t <= 40 Then
                            fy = 345.0
                            fu = 470.0
                        ElseIf t > 40 And t <= 63 Then
                            fy = 335.0
                            fu = 470.0
                        ElseIf t > 63 And t <= 80 Then
                            fy = 325.0
                            fu = 470.0
                        ElseIf t > 80 And t <= 100 Then
                            fy = 315.0
                            fu = 470.0
                        ElseIf t > 100 And t <= 150 Then
                            fy = 295.0
                            fu = 450.0
                        ElseIf t > 150 And t <= 200 Then
                            fy = 285.0
                            fu = 450.0
                        ElseIf t > 200 And t <= 250 Then
                            fy = 275.0
                            fu = 450.0
                        ElseIf t > 250 And t <= 400 Then
                            fy = 265.0
                            fu = 450.0
                        End If

                    ' For S450, NaN marks bands with no value. A NaN fy or fu carries through
                    ' every later arithmetic step, and any comparison against it is False.
                    Case beam.types.en_EC_steelGrades.S450
                        If t <= 3 Then
                            fy = 450.0
                            fu = Double.NaN 'here's no value for the ultimate tensile strength
                        ElseIf t > 3 And t <= 16 Then
                            fy = 450.0
                            fu = 550.0
                        ElseIf t > 16 And t <= 40 Then
                            fy = 430.0
                            fu = 550.0
                        ElseIf t > 40 And t <= 63 Then
                            fy = 410.0
                            fu = 550.0
                        ElseIf t > 63 And t <= 80 Then
                            fy = 390.0
                            fu = 550.0
                        ElseIf t > 80 And t <= 100 Then
                            fy = 380.0
                            fu = 550.0
                        ElseIf t > 100 And t <= 150 Then
                            fy = 380.0
                            fu = 530.0
                        ElseIf t > 150 And t <= 200 Then
                            fy = Double.NaN
                            fu = Double.NaN
                        ElseIf t > 200 And t <= 250 Then
                            fy = Double.NaN
                            fu = Double.NaN
                        ElseIf t > 250 And t <= 400 Then
                            fy = Double.NaN
                            fu = Double.NaN
                        End If
                End Select

            ' Rejection here exits before the log block at the end of the method, so a FAIL result
            ' adds nothing to strix.
            Case types.en_EC_NADs.GenericEC
                If t > 80 Then
                    FAIL = True
                    Exit Sub
                End If

                ' Only two section types are handled. Any other SectType leaves fy and fu
                ' unchanged without setting FAIL.
                Select Case SectType
                    Case beam.types.en_EC_SectionTypeForStrength.hot_rolled_structural_steel
                        Select Case Standard
                            Case beam.types.en_ENStandard.EN10025_2

                                Select Case SteelGrade
                                    Case beam.types.en_EC_steelGrades.S235
                                        ' Worked case: S355 with t = 25 gives fy 355 and fu 510,
                                        ' while t = 60 gives fy 335 and fu 470.
                                        If t <= 40 Then
                                            fy = 235.0
                                            fu = 360.0
                                        Else 't = flange thickness [mm]
                                            fy = 215.0
                                            fu = 360.0
                                        End If
                                    Case beam.types.en_EC_steelGrades.S275
                                        If t <= 40 Then
                                            fy = 275.0
                                            fu = 430.0
                                        Else 't = flange thickness [mm]
                                            fy = 255.0
                                            fu = 410.0
                                        End If
                                    Case beam.types.en_EC_steelGrades.S355
                                        If t <= 40 Then
                                            fy = 355.0
                                            fu = 510.0
                                        Else 't = flange thickness [mm]
                                            fy = 335.0
                                            fu = 470.0
                                        End If
                                    Case beam.types.en_EC_steelGrades.S450
                                        If t <= 40 Then
                                            fy = 440.0
                                            fu = 550.0
                                        Else 't = flange thickness [mm]
                                            fy = 410.0
                                            fu = 550.0
                                        End If

                                End Select

                            ' Under EN10025_3 only the two N_NL grades are recognised. Passing a
                            ' plain grade such as S355 with this standard leaves the outputs
                            ' untouched.
                            Case beam.types.en_ENStandard.EN10025_3
                                Select Case SteelGrade
                                    Case beam.types.en_EC_steelGrades.S275N_NL
                                        If t <= 40 Then
                                            fy = 275.0
                                            fu = 390.0
                                        Else 't = flange thickness [mm]
                                            fy = 255.0
                                            fu = 370.0
                                        End If
                                    Case beam.types.en_EC_steelGrades.S355N_NL
                                        If t <= 40 Then
                                            fy = 355.0
                                            fu = 490.0
                                        Else 't = flange thickness [mm]
                                            fy = 335.0
                                            fu = 470.0
                                        End If
                                End Select

                            ' The EN10025_4 grades share the same fy values as EN10025_3 but have
                            ' lower fu in both bands.
                            Case beam.types.en_ENStandard.EN10025_4
                                Select Case SteelGrade
                                    Case beam.types.en_EC_steelGrades.S275_M_ML
                                        If t <= 40 Then
                                            fy = 275.0
                                            fu = 370.0
                                        Else 't = flange thickness [mm]
                                            fy = 255.0
                                            fu = 360.0
                                        End If
                                    Case beam.types.en_EC_steelGrades.S355_M_ML
                                        If t <= 40 Then
                                            fy = 355.0
                                            fu = 470.0
                                        Else 't = flange thickness [mm]
                                            fy = 335.0
                                            fu = 450.0
                                        End If
                                End Select
                        End Select

                    ' Hollow sections use their own _H grades. The EN10210_1 and EN10219_1 lists
                    ' cover the same two grades with identical values up to t = 40.
                    Case beam.types.en_EC_SectionTypeForStrength.structural_hollow_sections

                        Select Case Standard
                            Case beam.types.en_ENStandard.EN10210_1
                                Select Case SteelGrade
                                    Case beam.types.en_EC_steelGrades.S235_H
                                        If t <= 40 Then
                                            fy = 235.0
                                            fu = 360.0
                                        Else 't = flange thickness [mm]
                                            fy = 215.0
                                            fu = 340.0
                                        End If
                                    Case beam.types.en_EC_steelGrades.S275_H
                                        If t <= 40 Then
                                            fy = 275.0
                                            fu = 430.0
                                        Else 't = flange thickness [mm]
                                            fy = 255.0
                                            fu = 410.0
                                        End If
                                End Select

                            ' Above t = 40, EN10219_1 returns NaN for both strengths rather than a
                            ' reduced value.
                            Case beam.types.en_ENStandard.EN10219_1
                                Select Case SteelGrade
                                    Case beam.types.en_EC_steelGrades.S235_H
                                        If t <= 40 Then
                                            fy = 235.0
                                            fu = 360.0
                                        Else 't = flange thickness [mm]
                                            fy = Double.NaN
                                            fu = Double.NaN
                                        End If
                                    Case beam.types.en_EC_steelGrades.S275_H
                                        If t <= 40 Then
                                            fy = 275.0
                                            fu = 430.0
                                        Else 't = flange thickness [mm]
                                            fy = Double.NaN
                                            fu = Double.NaN
                                        End If
                                End Select
                        End Select
                End Select

        End Select

        ' Only t and fy go to the log. fu is returned but not written here.
        strix = strix & vbLf
        strix = strix & "***  Material properties (EC)" & vbLf
        strix = strix & "SIDS_CommonCalcs/EC_section_check/CalcStrength" & vbLf
        strix = strix & "t                     = " & t & vbLf
        strix = strix & "fy                    = " & fy & vbLf & vbLf
    End Sub

    ''' <summary>
    ''' Returns the smaller of two stud resistances. P_Rd1 is the steel term from the capped fu and
    ''' the shank area. P_Rd2 is the concrete term from fck and Ecm. Because fu is ByVal, capping it
    ''' at 500 changes only the local copy and the logged value. Example: fu 450, stud_dia 19,
    ''' gamma_V 1.25 gives P_Rd1 = 0.8·450·π·19²/4/1.25 ≈ 81656.
    ''' </summary>
    Sub shear_connectors_strength(ByVal fu As Double, ByVal stud_dia As Double, ByVal gamma_V As Double, ByVal fck As Double, ByVal Ecm As Double, ByVal stud_height As Double, ByRef P_Rd As Double, ByRef strix As String)
        Rem design shear resistance of a stud connector
        fu = Math.Min(fu, 500.0)
        Dim P_Rd1, alpha, P_Rd2 As Double

        P_Rd1 = 0.8 * fu * Math.PI * stud_dia ^ 2 / 4 / gamma_V
        alpha = -1.0
        ' Height-to-diameter ratios from 3 to 4 inclusive give alpha between 0.8 and 1.0. Every
        ' other ratio, whether below 3 or above 4, takes the Else branch and gets alpha 1.0, so
        ' the -1.0 start value is always overwritten.
        If 3 <= stud_height / stud_dia And stud_height / stud_dia <= 4 Then
            alpha = 0.2 * (stud_height / stud_dia + 1)
        Else
            alpha = 1.0
        End If

        ' Continuing the example with stud_height 100 (ratio about 5.26, alpha 1), fck 30 and Ecm
        ' 33000 gives P_Rd2 = 0.29·1·361·√990000/1.25 ≈ 83332. The steel term 81656 therefore
        ' governs at the next step.
        P_Rd2 = 0.29 * alpha * stud_dia ^ 2 * Math.Sqrt(fck * Ecm) / gamma_V

        P_Rd = Math.Min(P_Rd1, P_Rd2)

        strix = strix & vbLf
        strix = strix & "***  Shear Connectors Strength" & vbLf
        strix = strix & "SIDS_CommonCalcs/EC_section_check/shear_connectors_strength" & vbLf
        strix = strix & "fu                    = " & fu & vbLf
        strix = strix & "stud_dia              = " & stud_dia & vbLf
        strix = strix & "gamma_V               = " & gamma_V & vbLf
        strix = strix & "P_Rd1                 = " & P_Rd1 & vbLf
        strix = strix & "alpha                 = " & alpha & vbLf
        strix = strix & "fck                   = " & fck & vbLf
        strix = strix & "Ecm                   = " & Ecm & vbLf
        strix = strix & "P_Rd2                 = " & P_Rd2 & vbLf
        strix = strix & "P_Rd                  = " & P_Rd & vbLf & vbLf

    End Sub

    'SectPartType: Outstand Flanges, Internal compression parts 
    'SectPart: Part subject to bending and compression, Part subject to compression, Part subject to bending
    Sub Classify(ByVal SectPartType As beam.types.en_EC_SectClassification_SectPartType, ByVal SectPart As beam.types.en_EC_SectClassification_Part, ByVal c As Double, ByVal t As Double, ByVal alpha As Double, ByVal fy As Double, ByRef sectClass As beam.types.en_EC_SectClassification_Class, ByRef strix As String) Implements ISection.Classify
        Rem  Table 5.2 — Maximum width-to-thickness ratios for compression elements
        Dim epsilon = Math.Sqrt(235 / fy) 'reference yield strength
        ' The class stays none for an unlisted part type.
        sectClass = beam.types.en_EC_SectClassification_Class.none
        ' epsilon scales every limit below. fy 235 gives 1.0, and fy 355 gives about 0.814, so the
        ' class 1 outstand limit 9·epsilon drops to about 7.32. fy = 0 makes epsilon infinite and
        ' every comparison True, which yields CLASS1. A NaN fy makes every comparison False, which
        ' yields the last branch.
        Select Case SectPartType
            Case beam.types.en_EC_SectClassification_SectPartType.Outstand_Flanges 'Outstand flanges
                ' All limits are inclusive, so c/t exactly equal to 9·epsilon is still CLASS1. The
                ' checks run from the tightest limit outward, so the first one met sets the class.
                If c / t <= 9 * epsilon Then
                    sectClass = beam.types.en_EC_SectClassification_Class.CLASS1
                ElseIf c / t <= 10 * epsilon Then
                    sectClass = beam.types.en_EC_SectClassification_Class.CLASS2
                ElseIf c / t <= 14 * epsilon Then
                    sectClass = beam.types.en_EC_SectClassification_Class.CLASS3
                Else
                    sectClass = beam.types.en_EC_SectClassification_Class.CLASS4
                End If
            Case beam.types.en_EC_SectClassification_SectPartType.Internal_compression_parts 'Internal compression parts
                Select Case SectPart
                    Case beam.types.en_EC_SectClassification_Part.Part_subject_to_bending_and_compression
                        ' The two formulas meet at alpha = 0.5, where 396/(13·0.5 − 1) and 36/0.5
                        ' both equal 72, so the class does not jump across the split. This branch
                        ' records anything beyond the class 2 limit as CLASS3 and has no CLASS4
                        ' outcome.
                        If alpha > 0.5 Then
                            If c / t <= 396 * epsilon / (13 * alpha - 1) Then
                                sectClass = beam.types.en_EC_SectClassification_Class.CLASS1
                            ElseIf c / t <= 456 * epsilon / (13 * alpha - 1) Then
                                sectClass = beam.types.en_EC_SectClassification_Class.CLASS2
                            Else
                                sectClass = beam.types.en_EC_SectClassification_Class.CLASS3
                            End If
                        Else
                            If c / t <= 36 * epsilon / alpha Then
                                sectClass = beam.types.en_EC_SectClassification_Class.CLASS1
                            ElseIf c / t <= 41.5 * epsilon / alpha Then
                                sectClass = beam.types.en_EC_SectClassification_Class.CLASS2
                            Else
                                sectClass = beam.types.en_EC_SectClassification_Class.CLASS3
                            End If
                        End If
                    ' Worked case: fy 235 (epsilon 1) with c/t = 35 passes 38 but not 33, giving
                    ' CLASS2.
                    Case beam.types.en_EC_SectClassification_Part.Part_subject_to_compression
                        If c / t <= 33 * epsilon Then
                            sectClass = beam.types.en_EC_SectClassification_Class.CLASS1
                        ElseIf c / t <= 38 * epsilon Then
                            sectClass = beam.types.en_EC_SectClassification_Class.CLASS2
                        ElseIf c / t <= 42 * epsilon Then
                            sectClass = beam.types.en_EC_SectClassification_Class.CLASS3
                        Else
                            sectClass = beam.types.en_EC_SectClassification_Class.CLASS4
                        End If

                    Case beam.types.en_EC_SectClassification_Part.Part_subject_to_bending
                        ' Worked case: fy 275 gives epsilon about 0.924, so the limits are about
                        ' 66.6, 76.7 and 114.6. A c/t of 70 is then CLASS2.
                        If c / t <= 72 * epsilon Then
                            sectClass = beam.types.en_EC_SectClassification_Class.CLASS1
                        ElseIf c / t <= 83 * epsilon Then
                            sectClass = beam.types.en_EC_SectClassification_Class.CLASS2
                        ElseIf c / t <= 124 * epsilon Then
                            sectClass = beam.types.en_EC_SectClassification_Class.CLASS3
                        Else
                            sectClass = beam.types.en_EC_SectClassification_Class.CLASS4
                        End If
                End Select

        End Select

        Rem print output
        Dim tmp = ""
        ' The label is blank for any part type other than the two listed, which matches the none
        ' class left by the first Select.
        Select Case SectPartType
            Case beam.types.en_EC_SectClassification_SectPartType.Outstand_Flanges 'Outstand flanges
                tmp = "Outstand Flanges"
            Case beam.types.en_EC_SectClassification_SectPartType.Internal_compression_parts 'Internal compression parts
                tmp = "Internal compression parts"
        End Select

        strix = strix & vbLf
        strix = strix & "***  Section classification" & vbLf
        strix = strix & "SIDS_CommonCalcs/EC_section_check/Classify" & vbLf
        strix = strix & "Section part          = " & tmp & vbLf
        strix = strix & "t                     = " & t & vbLf
        strix = strix & "c                     = " & c & vbLf
        strix = strix & "Class                 = " & sectClass & vbLf & vbLf
    End Sub

    ''' <summary>
    ''' The class selects the section modulus W. Classes 1 and 2 use plastic, class 3 the minimum
    ''' elastic and class 4 the minimum effective. Any other class leaves W at zero, which makes
    ''' M_Rd zero. The shear check must run before the bending resistance because its utilisation
    ''' decides whether fy is reduced. fy is ByVal, so ShearCheck receives the unreduced value and
    ''' the caller's fy is never changed.
    ''' </summary>
    Sub BendingMomentCheck(ByVal SectClass As beam.types.en_EC_SectClassification_Class, ByVal Wpl As Double, ByVal Wel_min As Double, ByVal Weff_min As Double, ByVal fy As Double, ByVal gamma_M As Double, ByVal M_Ed As Double, ByRef M_Rd As Double, ByRef UF As Double, ByRef strix As String, ByVal SectType As beam.types.en_EC_SectionShape, ByVal VEd As Double, ByVal sectAreaGross As Double, ByVal sectDepth As Double, ByVal bt As Double, ByVal bb As Double, ByVal tf As Double, ByVal tw As Double, ByVal r As Double, ByVal dbt As Double, ByVal dbb As Double, ByRef VcRd As Double, ByRef UFshear As Double, ByRef isHighShear As Boolean, ByRef out_data As ArrayList) Implements ISection.BendingMomentCheck
        isHighShear = False
        Dim W = 0.0
        Select Case SectClass
            Case beam.types.en_EC_SectClassification_Class.CLASS1, beam.types.en_EC_SectClassification_Class.CLASS2
                W = Wpl
            Case beam.types.en_EC_SectClassification_Class.CLASS3
                W = Wel_min
            Case beam.types.en_EC_SectClassification_Class.CLASS4
                W = Weff_min
        End Select

        Rem Shear check
        Dim rho As Double = 0.0
        ' ShearCheck appends its ten values to out_data before this method appends its own six.
        ' Readers find shear data at the front and bending data after it.
        ShearCheck(SectClass, SectType, VEd, sectAreaGross, sectDepth, bt, bb, tf, tw, r, dbt, dbb, fy, gamma_M, VcRd, UFshear, strix, out_data)

        Rem Bending Moment Resistance accounting for Shear
        If UFshear > 0.5 Then
            isHighShear = True
            rho = (2 * VEd / VcRd - 1) ^ 2
            fy = (1 - rho) * fy
        End If

        ' The reduced fy multiplies the whole modulus W. The logged fy shown next is the reduced
        ' value when isHighShear is set.
        M_Rd = W * fy / gamma_M
        UF = M_Ed / M_Rd

        strix = strix & vbLf
        strix = strix & "***  Bending moment check" & vbLf
        strix = strix & "SIDS_CommonCalcs/EC_section_check/BendingMomentCheck" & vbLf
        strix = strix & "W                     = " & W & vbLf
        strix = strix & "fy                    = " & fy & vbLf
        strix = strix & "gamma_M               = " & gamma_M & vbLf
        strix = strix & "UF(bending moment, incl. high shear check) = " & UF & vbLf & vbLf

        ' Positional order after the shear entries: UFshear, VcRd, rho (zero when shear is low),
        ' M_Rd, UF, isHighShear.
        out_data.Add(UFshear)
        out_data.Add(VcRd)
        out_data.Add(rho)
        out_data.Add(M_Rd)
        out_data.Add(UF)
        out_data.Add(isHighShear)

    End Sub

    ''' <summary>
    ''' Builds the shear area Av for the given shape, then sets VcRd from it for classes 1 to 3. hw
    ''' takes two flange thicknesses off the depth, so both flanges are taken as tf thick. A shape
    ''' not listed leaves Av at zero, which makes VcRd zero and UF a division by zero.
    ''' </summary>
    Sub ShearCheck(ByVal SectClass As beam.types.en_EC_SectClassification_Class, ByVal SectType As beam.types.en_EC_SectionShape, ByVal VEd As Double, ByVal sectAreaGross As Double, ByVal sectDepth As Double, ByVal bt As Double, ByVal bb As Double, ByVal tf As Double, ByVal tw As Double, ByVal r As Double, ByVal dbt As Double, ByVal dbb As Double, ByVal fy As Double, ByVal gamma_M As Double, ByRef VcRd As Double, ByRef UF As Double, ByRef strix As String, ByRef out_data As ArrayList) Implements ISection.ShearCheck
        Dim Av = 0.0
        Dim eta = 1.0
        Dim hw = sectDepth - 2 * tf
        Select Case SectType
            Case beam.types.en_EC_SectionShape.IorH, beam.types.en_EC_SectionShape.SFB
                ' For I, H and SFB the flange areas are removed and the web-root strip added back,
                ' with eta·hw·tw as the lower bound. Example: area 5380, bt = bb = 150, tf 10.7,
                ' tw 7.1, r 15, depth 300 gives 2566.97 against 278.6·7.1 ≈ 1978.06, so Av =
                ' 2566.97.
                Av = Math.Max(sectAreaGross - bt * tf - bb * tf + (tw + 2 * r) * tf, eta * hw * tw) 'cl. 6.2.6(3) shear area of hot-rolled I or H sections
            Case beam.types.en_EC_SectionShape.RHS, beam.types.en_EC_SectionShape.SHS
                ' For hollow shapes the passed r is replaced by 1.25·tf. That replaced value is
                ' the one logged into out_data. Because r is ByVal, the caller's value is
                ' unchanged.
                r = 1.25 * tf
                Av = sectAreaGross - bt * tf - bb * tf + (tw + r) * tf
            ' Tees remove only the one flange on their side and add back half of the web-root
            ' strip. TopTEE uses bt and BtmTEE uses bb.
            Case beam.types.en_EC_SectionShape.TopTEE 'cl. 6.2.6(5) shear area of rolled tees and hollow I sections
                Av = sectAreaGross - bt * tf + (2 * r + tw) * 0.5 * tf
            Case beam.types.en_EC_SectionShape.BtmTEE
                Av = sectAreaGross - bb * tf + (2 * r + tw) * 0.5 * tf
        End Select

        Dim VplRd As Double
        ' Class 4 sets nothing, so VcRd keeps the value the caller passed ByRef and VplRd
        ' stays at zero.
        Select Case SectClass
            Case beam.types.en_EC_SectClassification_Class.CLASS1, beam.types.en_EC_SectClassification_Class.CLASS2, beam.types.en_EC_SectClassification_Class.CLASS3
                ' Continuing the I-section example with fy 275 and gamma_M 1.0: VplRd =
                ' 2566.97·275/√3 ≈ 407560.
                VplRd = Av * (fy / Math.Sqrt(3)) / gamma_M
                VcRd = VplRd 'Formula 6.18
            Case beam.types.en_EC_SectClassification_Class.CLASS4

        End Select

        ' UF is the ratio of design shear to resistance. BendingMomentCheck reads it back through
        ' the ByRef argument to choose the high-shear path.
        UF = VEd / VcRd

        ' Positional order: sectAreaGross, tf, bt, bb, tw, r as used, eta, hw, VplRd, Av. This is
        ' ten entries in all.
        out_data.Add(sectAreaGross)
        out_data.Add(tf)
        out_data.Add(bt)
        out_data.Add(bb)
        out_data.Add(tw)
        out_data.Add(r)
        out_data.Add(eta)
        out_data.Add(hw)
        out_data.Add(VplRd)
        out_data.Add(Av)

        strix = strix & vbLf
        strix = strix & "***  Shear check" & vbLf
        strix = strix & "SIDS_CommonCalcs/EC_section_check/ShearCheck" & vbLf
        strix = strix & "Av                    = " & Av & vbLf
        strix = strix & "VcRd                  = " & VcRd & vbLf
        strix = strix & "VEd                   = " & VEd & vbLf
        strix = strix & "UF(Shear check)       = " & UF & vbLf & vbLf

    End Sub

    ''' <summary>
    ''' Checks shear together with torsion on a rectangular hollow section. The shear area is taken
    ''' as the depth share of the area, Av = A·h/(b + h). The torsional shear stress
    ''' MTQ/(2·torqModulus) is then compared with the shear strength fy/√3/gamma_M0, and that ratio
    ''' reduces Vpl_Rd linearly. Example: A 5000, depth 200, width 100 gives Av ≈ 3333.3. With fy
    ''' 355 and gamma_M0 1, the strength is about 204.96, and a tau_t_Ed of 41 leaves a factor of
    ''' about 0.8 on Vpl_Rd.
    ''' </summary>
    Sub CombinedShearAndTorsionRHS(ByVal VEd As Double, ByVal MTQ As Double, ByVal fy As Double, ByVal sectArea As Double, ByVal sectDepth As Double, ByVal sectWidth As Double, ByVal torqModulus As Double, ByVal gamma_M0 As Double, ByRef Av As Double, ByRef tau_t_Ed As Double, ByRef Vpl_Rd As Double, ByRef Vpl_T_Rd As Double, ByRef UF As Double, ByRef strix As String, ByRef out_data As ArrayList)
        Av = sectArea * sectDepth / (sectWidth + sectDepth)
        tau_t_Ed = MTQ / 2 / torqModulus
        Vpl_Rd = Av * (fy / Math.Sqrt(3)) / gamma_M0
        ' When tau_t_Ed reaches the shear strength, the factor becomes zero, making UF infinite.
        ' Beyond that the factor is negative, and UF turns negative as well.
        Vpl_T_Rd = (1 - tau_t_Ed / (fy / Math.Sqrt(3) / gamma_M0)) * Vpl_Rd
        UF = VEd / Vpl_T_Rd

        ' Positional order: sectArea, sectDepth, sectWidth, Av, MTQ, torqModulus, tau_t_Ed, fy,
        ' gamma_M0, Vpl_Rd, Vpl_T_Rd, UF. This is twelve entries in all.
        out_data.Add(sectArea)
        out_data.Add(sectDepth)
        out_data.Add(sectWidth)
        out_data.Add(Av)
        out_data.Add(MTQ)
        out_data.Add(torqModulus)
        out_data.Add(tau_t_Ed)
        out_data.Add(fy)
        out_data.Add(gamma_M0)
        out_data.Add(Vpl_Rd)
        out_data.Add(Vpl_T_Rd)
        out_data.Add(UF)

        ' The log block omits fy, gamma_M0 and tau_t_Ed. Those values appear only in out_data.
        strix = strix & vbLf
        strix = strix & "***  Combined shear and torsion" & vbLf
        strix = strix & "SIDS_CommonCalcs/EC_section_check/CombinedShearAndTorsionRHS" & vbLf
        strix = strix & "MTQ                    = " & MTQ & vbLf
        strix = strix & "torqModulus            = " & torqModulus & vbLf
        strix = strix & "Av                     = " & Av & vbLf
        strix = strix & "Vpl_Rd                 = " & Vpl_Rd & vbLf
        strix = strix & "Vpl_T_Rd               = " & Vpl_T_Rd & vbLf
        strix = strix & "UF(Combined shear and torsion) = " & UF & vbLf & vbLf
    End Sub

End Class
End Namespace
