' Runs Eurocode design checks on composite floor slabs with profiled steel sheeting: bending, web
' shear, concrete shear, longitudinal shear, punching, web crushing and their interactions. Each
' public Sub stands alone: it takes the design actions, geometry and material values by value and
' hands its results back through ByRef arguments. Most checks end with a utilisation UF, an action
' divided by its resistance, and several also append a labelled text block to the shared report
' string strix or fill fields of rslt_itm. Units are mixed: some checks take stresses in Pa and
' depths in metres and convert them to MPa and mm inside, while others use their inputs as given.
Imports System.Math
Imports pelnoRo.lorvaraEurocodeTypes
Imports pelnoRo.lorvaraEurocodeSupportCalcs
Imports pelnoRo.lorvaraEurocodeTypes.slab.types
Imports pelnoRo.lorvaraEurocodeTypes.steel.types
Imports pelnoRo.lorvaraEurocodeTypes.common.types

Namespace lorvaraEurocodeLibrary


    ''' <summary>
    ''' Holds no fields, so calls share no state except the strix and rslt_itm arguments the caller
    ''' passes in; only the shear-moment interaction check calls another method of this class.
    ''' </summary>
    Public Class EC_slab_section_check

#Region "cross section limit state checks"


        ''' <summary>
        ''' UF example: Mk_sagging = 5, MR_sagging = 10, Mk_hogging = 6, MR_hogging = 8 and gamma_M0
        ''' = 1 give 0.5 and 0.75, so UF = 0.75. A zero resistance makes its ratio infinite.
        ''' </summary>
        Public Sub EC_CS_slab_Moment_resist_Cross_section(ByVal gamma_M0 As Double, _
                                                ByVal Mk_sagging As Double, _
                                                ByVal Mk_hogging As Double, _
                                                ByVal MR_sagging As Double, _
                                                ByVal MR_hogging As Double, _
                                                ByRef UF As Double)

            ' The worse of the sagging and hogging moments, each against its resistance / gamma_M0.
            UF = Max(Mk_sagging * gamma_M0 / MR_sagging, Mk_hogging * gamma_M0 / MR_hogging)
        End Sub
        ''' <summary>
        ''' Gets the buckling shear strength fbv from the web slenderness, then turns it into a
        ''' shear resistance per unit width from the two inclined webs of each trough. fbv, V_bRd
        ''' and UF go back through ByRef, and a report block is appended to strix. rslt_itm is
        ''' passed in but not written.
        ''' </summary>
        Public Sub EC_CS_slab_Shear_resist_Cross_section(ByVal hw As Double, _
                                                ByVal sw As Double, _
                                                ByVal trough_spacing As Double, _
                                                ByVal t As Double, _
                                                ByVal phi_deg As Double, _
                                                ByVal gamma_M0 As Double, _
                                                ByVal VEd As Double, _
                                                ByVal fyb As Double, _
                                                ByVal E As Double, _
                                                ByVal web_stiffening_type As en_EC_metal_sheet_stiffening_at_support, _
                                                ByRef fbv As Double, _
                                                ByRef V_bRd As Double, _
                                                ByRef UF As Double, _
                                                ByRef strix As String, _
                                                ByRef rslt_itm As rslt_int)

            'der web shear resistance (expressions valid only for phi > 45°)

            Dim lambda_w As Double = Double.NaN
            V_bRd = Double.NaN

            'determination of f_bv
            ' Web slenderness, the same for both web types. For example, sw/t = 100, fyb = 350e6
            ' and E = 210e9 give about 1.41, which falls in the last unstiffened branch.
            lambda_w = 0.346 * (sw / t) * Sqrt(fyb / E)
            ' If web_stiffening_type matches neither case, no branch runs and fbv keeps whatever
            ' value the caller passed in.
            Select Case web_stiffening_type
                Case pelnoRo.lorvaraEurocodeTypes.slab.types.en_EC_metal_sheet_stiffening_at_support.web_without_stiffening
                    ' Unstiffened webs have three ranges. A lambda_w of exactly 0.83 still takes
                    ' the plastic value 0.58 fyb, and a lambda_w of exactly 1.4 fails the strict
                    ' "< 1.4" test and falls to the 0.67 / lambda_w² branch.
                    If lambda_w <= 0.83 Then
                        fbv = 0.58 * fyb
                    ElseIf lambda_w > 0.83 And lambda_w < 1.4 Then
                        fbv = 0.48 * fyb / lambda_w
                    Else
                        fbv = 0.67 * fyb / lambda_w ^ 2
                    End If
                ' Webs stiffened at the support keep the 0.48 fyb / lambda_w curve at every
                ' slenderness above 0.83, with no third range.
                Case pelnoRo.lorvaraEurocodeTypes.slab.types.en_EC_metal_sheet_stiffening_at_support.web_with_stiffening_at_support
                    If lambda_w <= 0.83 Then
                        fbv = 0.58 * fyb
                    Else
                        fbv = 0.48 * fyb / lambda_w
                    End If
            End Select

            'determination of V_bRd
            Dim phi As Double = phi_deg * Pi / 180
            ' The web force hw·t·fbv is divided by sin(phi) and gamma_M0, then multiplied by 2
            ' webs per trough_spacing. Example: hw = 0.05, t = 0.001, fbv = 203e6 (lambda_w ≤ 0.83
            ' with fyb = 350e6), phi = 60°, gamma_M0 = 1 and trough_spacing = 0.3 give 10150 /
            ' 0.866 × 2 / 0.3 ≈ 78,100.
            V_bRd = hw * t * fbv / (Sin(phi)) / gamma_M0 * 2 / trough_spacing
            UF = VEd / V_bRd

            ' strix is appended to, not replaced, so one report string can collect several checks
            ' in call order. The phi printed here is the value converted to radians, not phi_deg.
            strix += "***  CS, deck shear resistance" & vbLf
            strix += "trough_spacing            =" & trough_spacing & vbLf
            strix += "hw                        =" & hw & vbLf
            strix += "sw                        =" & sw & vbLf
            strix += "t                         =" & t & vbLf
            strix += "phi                       =" & phi & vbLf
            strix += "gamma_M0                  =" & gamma_M0 & vbLf
            strix += "VEd                       =" & VEd & vbLf
            strix += "fyb                       =" & fyb & vbLf
            strix += "E                         =" & E & vbLf
            strix += "web_stiffening_type       =" & web_stiffening_type & vbLf
            strix += "fbv                       =" & fbv & vbLf
            strix += "V_bRd                     =" & V_bRd & vbLf
            strix += "UF                        =" & UF & vbLf
        End Sub

        ''' <summary>
        ''' Concrete shear resistance of a one-metre strip of slab, using only the concrete in the
        ''' troughs. The result is the larger of the minimum-shear value and the reinforcement-ratio
        ''' value, and deckPw is then added to it.
        ''' </summary>
        Public Sub EC_NS_slab_Shear_resist_Cross_section(ByVal deck_trough_width As Double, _
                                                ByVal deck_trough_spacing As Double, _
                                                ByVal dist_centroind_extreme_fibre As Double, _
                                                ByVal Area_tensile_reinforcement As Double, _
                                                ByVal gamma_c As Double, _
                                                ByVal fck As Double, _
                                                ByVal VEd As Double, _
                                                ByRef V_Rdc As Double, _
                                                ByRef UF As Double, _
                                                ByRef strix As String, _
                                                ByRef rslt_itm As rslt_int, _
                                                ByVal deckPw As Double)

            'slab shear resistance of cross section
            ' two possible equations for V_Rdc exist, code says that the higher possible value may be adopted
            Dim fck_MN_m2 As Double = fck / 1000000
            ' bw is the trough share of a 1000 mm strip. For example, a trough width of 0.15 and a
            ' spacing of 0.3 give bw = 500.
            Dim bw As Double = 1000 * deck_trough_width / deck_trough_spacing 'trough width only
            Dim C_Rdc As Double = 0.18 / gamma_c
            Dim d As Double = dist_centroind_extreme_fibre
            Dim dp_mm As Double = d * 1000
            ' dp_mm treats d as metres. d = 0.1 gives dp_mm = 100 and 1 + √2 ≈ 2.41, which the cap
            ' holds at 2; depths of 200 mm or more give k ≤ 2 without the cap.
            Dim k As Double = Min(1 + Sqrt(200 / dp_mm), 2)
            Dim nu_min As Double = 0.035 * k ^ (3 / 2) * fck_MN_m2 ^ 0.5
            V_Rdc = nu_min * bw * dp_mm
            Dim rho_l As Double
            ' Converts the steel area from m² to mm² so it matches bw·dp_mm. The 0.02 cap on rho_l
            ' limits how much the reinforcement can raise the resistance.
            Dim Asl As Double = Area_tensile_reinforcement * 1000000
            rho_l = Min(Asl / (bw * dp_mm), 0.02)
            ' Worked example with bw = 500, dp_mm = 100, k = 2, fck = 30e6, gamma_c = 1.5 and Asl
            ' = 200 mm²: nu_min ≈ 0.542 gives 27,100 N; rho_l = 0.004 gives 0.12 × 2 × 12^(1/3) ×
            ' 50,000 ≈ 27,470 N, which is the larger and is kept.
            V_Rdc = Max(V_Rdc, C_Rdc * k * (100 * rho_l * fck_MN_m2) ^ (1 / 3) * bw * dp_mm)

            ' deckPw is added directly to a value in N (MPa × mm²), so the caller must supply it
            ' in the same unit.
            V_Rdc = V_Rdc + deckPw

            UF = VEd / V_Rdc

            ' Only the intermediate values go into rslt_itm. V_Rdc and UF come back through the
            ' ByRef arguments instead.
            rslt_itm.EC_NS_slab_Shear_resist_Cross_section.bw = bw
            rslt_itm.EC_NS_slab_Shear_resist_Cross_section.C_Rdc = C_Rdc
            rslt_itm.EC_NS_slab_Shear_resist_Cross_section.dp_mm = dp_mm
            rslt_itm.EC_NS_slab_Shear_resist_Cross_section.k = k
            rslt_itm.EC_NS_slab_Shear_resist_Cross_section.nu_min = nu_min
            rslt_itm.EC_NS_slab_Shear_resist_Cross_section.rho_l = rho_l


            strix += "***  NS, slab shear resistance of cross-section" & vbLf
            strix += "deck_trough_width     =" & deck_trough_width & vbLf
            strix += "deck_trough_spacing   =" & deck_trough_spacing & vbLf
            strix += "bw                    =" & bw & vbLf
            strix += "C_Rdc                 =" & C_Rdc & vbLf
            strix += "dist_cntr_extr.fibre  =" & dist_centroind_extreme_fibre & vbLf
            strix += "k                     =" & k & vbLf
            strix += "nu_min                =" & nu_min & vbLf
            strix += "V_Rdc                 =" & V_Rdc & vbLf
            strix += "Asl                   =" & Asl & vbLf
            strix += "rho_l                 =" & rho_l & vbLf
            strix += "VEd                   =" & VEd & vbLf
            strix += "UF                    =" & UF & vbLf

        End Sub
        ''' <summary>
        ''' Adds three shear contributions per metre width: concrete over the bars in the troughs,
        ''' concrete under the mesh over the crests, and the vertical shear capacity of the sheeting
        ''' webs. It fills rslt_itm and returns V_Rdc and UF, but it writes nothing to strix.
        ''' </summary>
        Public Sub EC_NS_slab_Shear_resist_Cross_section_WithBars(ByVal deck_trough_width As Double, _
                                                    ByVal deck_trough_spacing As Double, _
                                                    ByVal deck_crest_width As Double, _
                                                    ByVal deck_h As Double, _
                                                    ByVal deck_thk As Double, _
                                                    ByVal deck_py As Double, _
                                                    ByVal slabDepth As Double, _
                                                    ByVal meshCover As Double, _
                                                    ByVal meshDia As Double, _
                                                    ByVal meshA As Double, _
                                                    ByVal bar_yp As Double, _
                                                    ByVal Ape_bar As Double, _
                                                    ByVal gamma_c As Double, _
                                                    ByVal fck As Double, _
                                                    ByVal VEd As Double, _
                                                    ByRef V_Rdc As Double, _
                                                    ByRef UF As Double, _
                                                    ByRef strix As String, _
                                                    ByRef rslt_itm As rslt_int)

            Dim fck_MN_m2 As Double = fck / 1000000
            Dim C_Rdc As Double = 0.18 / gamma_c
            ' No unit conversion is done here: slabDepth and bar_yp are used directly as the mm
            ' depth in the k and nu_min formulas.
            Dim dp_mm As Double = slabDepth - bar_yp
            ' The width of the trough concrete is scaled by bar_yp / deck_h. A bar height equal to
            ' the deck height uses the full trough width (spacing minus crest), and lower bars use
            ' proportionally less.
            Dim bw As Double = 1000 / deck_trough_spacing * (deck_trough_spacing - deck_crest_width) * (bar_yp / deck_h) 'varible parameters


            'bars
            Dim k As Double = Min(1 + Sqrt(200 / dp_mm), 2)
            Dim rho_l As Double = Min(Ape_bar / (bw * dp_mm), 0.02)
            Dim V_Rdc_bars As Double = C_Rdc * k * (100 * rho_l * fck_MN_m2) ^ (1 / 3) * bw * dp_mm
            Dim nu_min As Double = 0.035 * k ^ (3 / 2) * fck_MN_m2 ^ 0.5
            ' As in the plain cross-section check, the minimum-shear value sets a floor under the
            ' reinforcement-based resistance.
            V_Rdc_bars = Max(V_Rdc_bars, nu_min * bw * dp_mm)

            ' sheeting
            Dim c As Double = Sqrt((deck_h - deck_thk) ^ 2 + (1 / 2 * (deck_trough_spacing - deck_crest_width - deck_trough_width)) ^ 2)
            Dim Vlu = c * deck_thk * deck_py / Sqrt(3)
            ' 57.2957… is 180/π, so Atan of rise over half-run is turned into degrees. Taking it
            ' from 90 gives the web's angle from the vertical.
            Dim a_deg = 90 - 57.29577951308232 * Atan(2 * (deck_h - deck_thk) / (deck_trough_spacing - deck_crest_width - deck_trough_width))
            ' Vlu is the shear yield force of one web (area times yield / √3). Its vertical
            ' component, cos(a), is multiplied by two webs per trough and by the number of troughs
            ' in 1000 units of width.
            Dim VRd_p As Double = (1000 / deck_trough_spacing * 2) * Vlu * Cos(a_deg * Pi / 180)


            'mesh
            Dim dp_mm_mesh As Double = meshCover + meshDia / 2
            Dim Asl_mesh As Double = 1000 / deck_trough_spacing * deck_crest_width * meshA / 1000
            ' The mesh concrete width uses the crest share of the strip, scaled by the same bar_yp
            ' / deck_h factor as the trough width above.
            Dim bw_mesh As Double = 1000 / deck_trough_spacing * deck_crest_width * (bar_yp / deck_h) 'varible parameters
            Dim k_mesh As Double = Min(1 + Sqrt(200 / dp_mm_mesh), 2)
            Dim rho_l_mesh As Double = Min(Asl_mesh / (bw_mesh * dp_mm_mesh), 0.02)
            Dim V_Rdc_mesh As Double = C_Rdc * k_mesh * (100 * rho_l_mesh * fck_MN_m2) ^ (1 / 3) * bw_mesh * dp_mm_mesh
            Dim nu_min_mesh As Double = 0.035 * k_mesh ^ (3 / 2) * fck_MN_m2 ^ 0.5
            V_Rdc_mesh = Max(V_Rdc_mesh, nu_min_mesh * bw_mesh * dp_mm_mesh)


            ' The three parts are added with no reduction for interaction between them, and UF =
            ' VEd divided by this sum.
            V_Rdc = V_Rdc_bars + V_Rdc_mesh + VRd_p
            UF = VEd / V_Rdc


            rslt_itm.EC_NS_slab_Shear_resist_Cross_section.bw = bw
            rslt_itm.EC_NS_slab_Shear_resist_Cross_section.C_Rdc = C_Rdc
            rslt_itm.EC_NS_slab_Shear_resist_Cross_section.dp_mm = dp_mm
            rslt_itm.EC_NS_slab_Shear_resist_Cross_section.k = k
            rslt_itm.EC_NS_slab_Shear_resist_Cross_section.nu_min = nu_min
            rslt_itm.EC_NS_slab_Shear_resist_Cross_section.rho_l = rho_l
            ' The V_Rdc field holds only the bar contribution. The combined value goes back
            ' through the ByRef V_Rdc, and C_Rdc_mesh repeats the same C_Rdc.
            rslt_itm.EC_NS_slab_Shear_resist_Cross_section.V_Rdc = V_Rdc_bars
            rslt_itm.EC_NS_slab_Shear_resist_Cross_section.bw_mesh = bw_mesh
            rslt_itm.EC_NS_slab_Shear_resist_Cross_section.C_Rdc_mesh = C_Rdc
            rslt_itm.EC_NS_slab_Shear_resist_Cross_section.dp_mm_mesh = dp_mm_mesh
            rslt_itm.EC_NS_slab_Shear_resist_Cross_section.k_mesh = k_mesh
            rslt_itm.EC_NS_slab_Shear_resist_Cross_section.nu_min_mesh = nu_min_mesh
            rslt_itm.EC_NS_slab_Shear_resist_Cross_section.rho_l_mesh = rho_l_mesh
            rslt_itm.EC_NS_slab_Shear_resist_Cross_section.V_Rdc_mesh = V_Rdc_mesh

            rslt_itm.EC_NS_slab_Shear_resist_Cross_section.Vlu = Vlu
            rslt_itm.EC_NS_slab_Shear_resist_Cross_section.a = a_deg
            rslt_itm.EC_NS_slab_Shear_resist_Cross_section.VRd_p = VRd_p

        End Sub

        ''' <summary>
        ''' Returns two m-k style longitudinal shear resistances for the two shear spans. It also
        ''' works out a stud end-anchorage resistance P_pbRd, which is stored in rslt_itm but not
        ''' added into V_lRd1 or V_lRd2.
        ''' </summary>
        Public Sub EC_NS_slab_Longitudinal_shear(ByVal numShearCon As Integer, _
                                         ByVal stud_use As Boolean, _
                                          ByVal deck_hgh As Double, _
                                          ByVal stud_dia As Double, _
                                          ByVal width_trough_midhgh As Double, _
                                          ByVal thk_sheet As Double, _
                                          ByVal fypd As Double, _
                                          ByVal fck As Double, _
                                          ByVal fu_stud As Double, _
                                          ByVal gamma_vs As Double, _
                                          ByVal Ecm As Double, _
                                          ByVal dp As Double, _
                                          ByVal Mr As Double, _
                                          ByVal Kr As Double, _
                                          ByVal Ap As Double, _
                                          ByVal shear_span_case1 As Double, _
                                          ByVal shear_span_case2 As Double, _
                                          ByRef V_lRd1 As Double, _
                                          ByRef V_lRd2 As Double, _
                                          ByRef rslt_itm As rslt_int)


            'longitudinal shear
            'mechanical interlock

            'checks longitudinal shear at 2 range of locations from deck base support: 
            '1st option 305mm from deck base support
            '2nd at a distance of L/4

            Dim n_p As Integer = numShearCon
            Dim h_p As Double = deck_hgh
            Dim d_s As Double = stud_dia
            ' h_used adds two stud diameters to the deck height, so h_used / d_s equals h_p / d_s
            ' + 2.
            Dim h_used As Double = h_p + 2 * d_s
            Dim b0 As Double = width_trough_midhgh

            Dim l_s As Double = 1.1 * d_s
            Dim l_p As Double = 1.5 * l_s
            ' Because l_p is 1.5 × l_s, l_p / l_s is 1.5 for any nonzero stud diameter, so alpha
            ' is 2.5 and the limit of 6 never applies.
            Dim alpha As Double = Min(6, 1 + l_p / l_s)
            Dim t As Double = thk_sheet
            Dim P_pbRd, P_pbRd_shear_connection, P_pbRd_flng As Double
            P_pbRd = 0.0
            ' The sheet-bearing value is always calculated, but it only reaches P_pbRd inside the
            ' stud branch below.
            P_pbRd_flng = alpha * l_s * t * fypd

            ' With no connectors or studs not in use, P_pbRd stays 0.0.
            If n_p <> 0 And stud_use = True Then

                'check longitudinal shear in shear connection
                Dim eta As Double = 0.7 * b0 / (Sqrt(n_p) * h_p) * (h_used / h_p - 1)
                Dim P_u As Double = 0.8 * fu_stud * PI * (d_s ^ 2 / 4) / gamma_vs
                Dim alpha_ As Double
                ' Example: h_p = 60 and d_s = 19 give h_used = 98 and a ratio of about 5.16, so
                ' alpha_ = 1. When h_p < d_s the ratio is below 3, neither branch runs, and alpha_
                ' keeps its default of 0, which makes the concrete term and so P_u zero.
                If (h_used / d_s) > 4 Then
                    alpha_ = 1
                ElseIf (h_used / d_s >= 3 And h_used / d_s <= 4) Then
                    alpha_ = 0.2 * (h_used / d_s + 1)
                End If
                Dim P_induced_connector As Double = 0.29 * alpha_ * d_s ^ 2 * Sqrt(fck * Ecm) / gamma_vs
                ' The stud resistance is the smaller of steel failure (0.8 fu × shank area) and
                ' concrete failure (0.29 alpha_ d² √(fck Ecm)), both divided by gamma_vs.
                P_u = Min(P_u, P_induced_connector)
                P_pbRd_shear_connection = eta * P_u
                P_pbRd = Min(P_pbRd_flng, P_pbRd_shear_connection)
            End If

            Dim b As Double = 1
            ' With b = 1, V_lRd = dp / gamma_vs × (Mr·Ap / Ls + Kr). Example: dp = 0.1, gamma_vs =
            ' 1.25, Mr·Ap = 30, Ls = 0.3 and Kr = 0.05 give 0.08 × 100.05 ≈ 8.0. The shorter shear
            ' span gives the larger value.
            V_lRd1 = b * dp / gamma_vs * (Mr * Ap / (b * shear_span_case1) + Kr)
            V_lRd2 = b * dp / gamma_vs * (Mr * Ap / (b * shear_span_case2) + Kr)

            ' Only P_pbRd is written to rslt_itm. The connection and flange parts are not kept.
            rslt_itm.EC_NS_slab_Longitudinal_shear.P_pbRd = P_pbRd

        End Sub

        ''' <summary>
        ''' Punching resistance is the smaller of two values: a concrete-crushing limit on the
        ''' loaded-area perimeter u_0, and a shear stress nu_Rdc on a wider perimeter u_1. Both use
        ''' the depth of concrete above the deck as d.
        ''' </summary>
        Public Sub EC_NS_slab_Punching_shear(ByVal V_Ed As Double, _
                                             ByVal deck_depth As Double, _
                                             ByVal overall_slab_depth As Double, _
                                             ByVal dist_centroind_extreme_fibre As Double, _
                                             ByVal load_width1 As Double, _
                                             ByVal load_width2 As Double, _
                                             ByVal A_sly As Double, _
                                             ByVal A_slz As Double, _
                                             ByVal fck As Double, _
                                             ByVal gamma_c As Double, _
                                             ByRef V_Rd As Double, _
                                             ByRef UF As Double, _
                                             ByRef strix As String, _
                                             ByRef rslt_itm As rslt_int)

            'determines punching shear resistance on control perimeters
            Dim v As Double = 0.6 * (1 - fck / 250000000) '(6.11)
            ' fck is taken in Pa, so dividing by 250e6 matches 250 MPa. fck = 30e6 gives v = 0.6 ×
            ' 0.88 = 0.528, and with gamma_c = 1.5, nu_Rdmax = 0.5 × 0.528 × 20e6 = 5.28e6.
            Dim fcd As Double = fck / gamma_c
            Dim nu_Rdmax As Double = 0.5 * v * fcd '(6.10)
            Dim lp As Double = Double.NaN
            Dim solid_slab_depth As Double = overall_slab_depth - deck_depth


            Dim PunchesingShearA As Double
            Dim ConcretePunchingCapA As Double
            'perimeter u_0: parrallel to supported edge
            lp = 2 * (load_width1 + load_width2)
            ' The u_0 perimeter is the outline of the loaded rectangle, 2 × (w1 + w2), times the
            ' solid depth. The crushing capacity then multiplies this area by nu_Rdmax in Pa.
            PunchesingShearA = lp * solid_slab_depth
            ConcretePunchingCapA = nu_Rdmax * lp * solid_slab_depth
            Dim d As Double = solid_slab_depth
            Dim dp_mm As Double = d * 1000
            ' dp_mm = d × 1000 assumes the depths are in metres, the same convention as the
            ' cross-section shear check.
            Dim k As Double = Min(1 + Sqrt(200 / dp_mm), 2)
            Dim nu_min As Double = (0.035 * k ^ (3 / 2) * (fck / 1000000) ^ 0.5) 'N/mm2
            ' Each reinforcement ratio is the steel area divided by the solid depth alone; the
            ' ratio used is their geometric mean, capped at 0.02.
            Dim rho_ly As Double = A_sly / solid_slab_depth
            Dim rho_lz As Double = A_slz / solid_slab_depth
            Dim rho_l As Double = Min(Sqrt(rho_ly * rho_lz), 0.02)
            Dim C_Rdc As Double = 0.18 / gamma_c
            Dim nu_Rdc As Double = Max(nu_min, C_Rdc * k * (100 * rho_l * fck / 1000000) ^ (1 / 3)) 'N/mm2
            ' nu_Rdc is worked out in MPa (N/mm²) and then scaled to Pa, so it can be multiplied
            ' by lengths in metres like nu_Rdmax above.
            nu_Rdc = nu_Rdc * 1000000

            'second perimeter u_1***************************************************
            'perimeter u_1: mid-way betweeen the perimeter of the concentrated 
            'loading or reaction area and the critical perimeter u_0
            Dim hc As Double = solid_slab_depth
            Dim dp As Double = dist_centroind_extreme_fibre
            ' The u_1 perimeter adds rounded corners (2π hc) and 4 (dp − hc) to the loaded
            ' outline. lp is reused, so after this line it holds u_1, not u_0.
            lp = 2 * (load_width1 + load_width2) + 2 * PI * (hc) + 4 * (dp - hc)
            Dim vRdc2 As Double = nu_Rdc * lp * solid_slab_depth
            ' The smaller of the crushing limit at u_0 and the concrete shear at u_1 governs.
            V_Rd = Min(ConcretePunchingCapA, vRdc2)
            UF = V_Ed / V_Rd


            ' ShearA_control is u_1 times the depth, because lp has been overwritten above.
            ' ShearA_conc keeps the u_0 area.
            rslt_itm.EC_NS_slab_Punch_shear.nu_Rdmax = nu_Rdmax
            rslt_itm.EC_NS_slab_Punch_shear.ShearA_conc = PunchesingShearA
            rslt_itm.EC_NS_slab_Punch_shear.nu_Rdc = nu_Rdc
            rslt_itm.EC_NS_slab_Punch_shear.ShearA_control = lp * solid_slab_depth

            strix += "***  NS, slab punching shear" & vbLf
            strix += "fck                   =" & fck & vbLf
            strix += "nu                    =" & v & vbLf
            strix += "gamma_c               =" & gamma_c & vbLf
            strix += "fcd                   =" & fcd & vbLf
            strix += "nu_Rdmax              =" & nu_Rdmax & vbLf
            ' u_0 is recalculated here for the report, since lp now holds u_1, which is printed
            ' further down under the second lp label.
            strix += "lp                    =" & 2 * (load_width1 + load_width2) & vbLf
            strix += "d                     =" & solid_slab_depth & vbLf
            strix += "k                     =" & k & vbLf
            strix += "nu_min                =" & nu_min & vbLf
            strix += "A_sly                 =" & A_sly & vbLf
            strix += "A_slz                 =" & A_slz & vbLf
            strix += "rho_ly                =" & rho_ly & vbLf
            strix += "rho_lz                =" & rho_lz & vbLf
            strix += "rho_l                 =" & rho_l & vbLf
            strix += "C_Rdc                 =" & C_Rdc & vbLf
            strix += "nu_Rdc                =" & nu_Rdc & vbLf
            strix += "hc                    =" & hc & vbLf
            strix += "dp                    =" & dp & vbLf
            strix += "lp                    =" & lp & vbLf
            strix += "V_Rd1                 =" & ConcretePunchingCapA & vbLf
            strix += "V_Rd2                 =" & vRdc2 & vbLf
            strix += "UF                    =" & UF & vbLf

        End Sub


#End Region

#Region "combined cross section limit state checks"
        ''' <summary>
        ''' Web crushing resistance per EC3-1-3 6.1.7: it gives a calculated value R_wRd_calc and,
        ''' where available, a test-based value Rw_Rd_test. Each is returned with its own
        ''' utilisation. Pw works both ways: it is a test input and can be overwritten with the
        ''' calculated value.
        ''' </summary>
        Public Sub EC_CS_slab_crushing_crippling_buckling_resist_Cross_section(ByVal F_Ed As Double, _
                                                ByVal V_Ed1 As Double, _
                                                ByVal V_Ed2 As Double, _
                                                ByVal r As Double, _
                                                ByVal t As Double, _
                                                ByVal st As Double, _
                                                ByVal c As Double, _
                                                ByVal gamma_M1 As Double, _
                                                ByVal nospans As Integer, _
                                                ByVal coeff As Double, _
                                                ByRef Pw As Double, _
                                                ByVal hw As Double, _
                                                ByVal phi As Double, _
                                                ByVal ss As Double, _
                                                ByVal fyb As Double, _
                                                ByVal E As Double, _
                                                ByRef R_wRd_calc As Double, _
                                                ByRef Rw_Rd_test As Double, _
                                                ByRef fail As Boolean, _
                                                ByRef fail_reason As String, _
                                                ByRef UF_calc As Double, _
                                                ByRef UF_test As Double, _
                                                ByRef strix As String)


            Dim l_a As Double
            Dim beta_V As Double
            Dim l_a_red As Double
            Dim c_min
            Dim mag_fac As Double
            Dim theta As Double
            Dim m_as As Double
            ' fail_reason is set to the passing message at the start, but fail is only ever set to
            ' True here, so the caller must start it at False.
            fail_reason = "Limits have been met, OK."
            c_min = 0.04 'in
            theta = phi * Pi / 180

            Dim utiliObj As New pelnoRo.lorvaraEurocodeSupportCalcs.lorvara_cls_utils
            'determines the resistance to cross-section crushing (web crushing) according to EC3-1-3 6.1.7.2

            l_a = Double.NaN
            m_as = Double.NaN
            beta_V = Double.NaN
            mag_fac = Double.NaN

            'determination of maximaum bearing length from Table 6.1a
            beta_V = Max(Abs(V_Ed1), Abs(V_Ed2)) - Min(Abs(V_Ed1), Abs(V_Ed2))
            beta_V /= (Abs(V_Ed1) + Abs(V_Ed2))
            ' A single span uses the smaller coefficient 0.075 and the shortest bearing length
            ' 0.01, whatever beta_V is.
            If nospans = 1 Then
                m_as = 0.075
                mag_fac = 0.5
                l_a = 0.01
            Else
                m_as = 0.15
                mag_fac = 1.0
                ' Between beta_V 0.2 and 0.3, l_a is interpolated linearly from ss down to 0.01.
                ' For example, beta_V = 0.25 gives the midpoint (ss + 0.01) / 2.
                If beta_V <= 0.2 Then
                    l_a = ss
                ElseIf beta_V >= 0.3 Then
                    l_a = 0.01
                Else
                    Dim lookup1() As Double = {0.2, 0.3}
                    Dim lookup2() As Double = {ss, 0.01}
                    utiliObj.SimpleInterpolation(beta_V, lookup1, lookup2, l_a)
                End If
            End If

            ' The per-web resistance is scaled by 2 / st, so it applies to two webs for each st of
            ' width.
            l_a_red = 2 / st
            Rw_Rd_test = -99999
            ' A measured Pw takes precedence, then a coefficient formula. NaN, −999 and 0 all
            ' count as "not given", and −99999 marks that no test value is available.
            If Not Double.IsNaN(Pw) And Pw <> -999 And Pw <> 0.0 Then
                Rw_Rd_test = Pw
            ElseIf Not Double.IsNaN(coeff) And coeff <> -999 And coeff <> 0.0 Then
                Rw_Rd_test = coeff * (0.5 + Sqrt(0.02 * l_a / t)) / gamma_M1
            End If

            ' If the geometry limits below fail, R_wRd_calc stays 0.0, so UF_calc later becomes
            ' F_Ed / 0, which is infinite for a nonzero F_Ed or NaN for zero.
            R_wRd_calc = 0.0

            'check maximum cross-section dimensions
            If (r / t > 10 Or c < c_min Or hw / t > 200 * Sin(theta) Or phi < 45 Or phi > 90) Then
                fail = True
                fail_reason = "Limits required by 6.1.7.3 of EC 1993-1-3 have not been met."

            Else
                ' The resistance gets smaller with larger r/t through (1 − 0.1 √(r/t)), gets
                ' larger with bearing length l_a, and gets larger with web steepness through (2.4
                ' + (phi/90)²). Here phi is still in degrees.
                R_wRd_calc = (m_as * t ^ 2 * Sqrt(fyb * E) * (1 - 0.1 * Sqrt(r / t)) * (0.5 + Sqrt(0.02 * l_a / t)) * (2.4 + (phi / 90) ^ 2)) / gamma_M1
                R_wRd_calc = R_wRd_calc * l_a_red

            End If

            ' When no test value exists, Pw is replaced by the calculated resistance, so the
            ' caller gets the value that was actually used.
            If Rw_Rd_test = -99999 Or Double.IsNaN(Rw_Rd_test) Then
                Pw = R_wRd_calc
            End If

            UF_calc = F_Ed / R_wRd_calc
            ' UF_test is only assigned when a test value exists; otherwise it keeps the caller's
            ' value.
            If Rw_Rd_test <> -99999 Then UF_test = F_Ed / Rw_Rd_test

            strix += "***  CS, slab crushing, crippling and buckling resistance of cross section " & vbLf
            strix += "fail_r                =" & fail_reason & vbLf
            strix += "l_a                   =" & l_a & vbLf
            strix += "beta_V                =" & beta_V & vbLf
            strix += "R_wRd_test            =" & Rw_Rd_test & vbLf
            strix += "R_wRd_calc            =" & R_wRd_calc & vbLf
            strix += "t                     =" & t & vbLf
            strix += "fyb                   =" & fyb & vbLf
            strix += "E                     =" & E & vbLf
            strix += "r                     =" & r & vbLf
            strix += "phi                   =" & phi & vbLf
            strix += "gamma_M1              =" & gamma_M1 & vbLf
            strix += "V_Ed1                 =" & V_Ed1 & vbLf
            strix += "V_Ed2                 =" & V_Ed2 & vbLf
            strix += "UF_calc               =" & UF_calc & vbLf
            strix += "UF_test               =" & UF_test & vbLf


        End Sub

        ''' <summary>
        ''' Checks bending combined with web shear by calling the shear resistance check first and
        ''' reusing its V_bRd. Both checks append their blocks to strix.
        ''' </summary>
        Public Sub EC_CS_slab_Shear_Moment_Interaction(ByVal hw As Double, _
                                                ByVal sw As Double, _
                                                ByVal t As Double, _
                                                ByVal phi As Double, _
                                                ByVal gamma_M0 As Double, _
                                                ByVal fyb As Double, _
                                                ByVal E As Double, _
                                                ByVal web_stiffening_type As en_EC_metal_sheet_stiffening_at_support, _
                                                ByVal trough_spacing As Double, _
                                                ByVal VEd As Double, _
                                                ByVal MyEd As Double, _
                                                ByVal My_Rd As Double, _
                                                ByVal M_fRd As Double, _
                                                ByVal M_plRd As Double, _
                                                ByRef V_bRd As Double, _
                                                ByRef UF As Double, _
                                                ByRef FAILREASON As String, _
                                                ByRef strix As String)

            Dim lambda_w As Double = Double.NaN
            Dim f_bV As Double = Double.NaN
            Dim rslt_itm As rslt_int

            ' The ByRef UF slot of the call is filled from lambda_w, so lambda_w comes back
            ' holding VEd / V_bRd, not the slenderness. rslt_itm is a local passed only to satisfy
            ' the signature.
            EC_CS_slab_Shear_resist_Cross_section(hw, sw, trough_spacing, t, phi, gamma_M0, VEd, fyb, E, web_stiffening_type, f_bV, V_bRd, lambda_w, strix, rslt_itm)

            Dim Vw_Rd As Double = V_bRd
            ' Because of that call, the interaction is only evaluated when VEd / V_bRd is above
            ' 0.5; otherwise UF is 0 with a low-shear message.
            If lambda_w > 0.5 Then
                Dim term1 As Double = MyEd / My_Rd
                Dim term2 As Double = 1 - M_fRd / M_plRd
                ' term3 is 0 at VEd = Vw_Rd / 2 and 1 at VEd = Vw_Rd. For example, MyEd/My_Rd =
                ' 0.6, M_fRd/M_plRd = 0.7 and VEd/Vw_Rd = 0.8 give 0.6 + 0.3 × 0.36 = 0.708.
                Dim term3 As Double = 2 * VEd / Vw_Rd - 1
                UF = term1 + term2 * term3 ^ 2
            Else
                UF = 0.0
                FAILREASON = "Low shear. Check not required."
            End If

            strix += "***  CS, slab Shear Moment Interaction" & vbLf
            strix += "fbv                   =" & f_bV & vbLf
            strix += "Vw_Rd                 =" & Vw_Rd & vbLf
            strix += "MyEd                  =" & MyEd & vbLf
            strix += "My_Rd                 =" & My_Rd & vbLf
            strix += "VEd                   =" & VEd & vbLf
            strix += "Vw_Rd                 =" & Vw_Rd & vbLf

            strix += "UF                    =" & UF & vbLf


        End Sub

        ''' <summary>
        ''' Checks moment together with support reaction for two load cases and reports the worse
        ''' one. By default it uses a linear sum divided by web_crushing_uf; the alternate version
        ''' reduces the moment capacity by the reaction ratio.
        ''' </summary>
        Public Sub EC_CS_slab_Web_Crushing_and_Moment_Interaction(ByVal M_Ed_case1 As Double, _
                                                                  ByVal F_Ed_case1 As Double, _
                                                                  ByVal M_Ed_case2 As Double, _
                                                                  ByVal F_Ed_case2 As Double, _
                                                                  ByVal M_cRd As Double, _
                                                                  ByVal R_wRd As Double, _
                                                                  ByRef UF As Double, _
                                                                  ByRef UF1 As Double, _
                                                                  ByRef UF2 As Double, _
                                                                  ByRef UF_R_Case1 As Double, _
                                                                  ByRef UF_R_Case2 As Double, _
                                                                  ByRef strix As String, _
                                                                  ByRef CS_MrN_Case1 As Double, _
                                                                  ByRef CS_MrN_Case2 As Double, _
                                                                  Optional alternate_version As Boolean = False, _
                                                                  Optional MP_lowerLimit As Double = -1, _
                                                                  Optional Interaction_limit As Double = -1, _
                                                                  Optional RP_factor As Double = -1, _
                                                                  Optional web_crushing_uf As Double = 1.25)

            ' The alternate path depends on MP_lowerLimit, Interaction_limit and RP_factor
            ' supplied by the caller. The default path does not use them.
            If alternate_version Then

                UF_R_Case1 = F_Ed_case1 / R_wRd

                If UF_R_Case1 > MP_lowerLimit Then
                    ' Example: Interaction_limit = 1.25, RP_factor = 1 and F/R = 0.5 leave a
                    ' moment capacity of 0.75 M_cRd. The floor at 0 stops the capacity going
                    ' negative when the reaction is large.
                    CS_MrN_Case1 = Max((Interaction_limit - RP_factor * UF_R_Case1) * M_cRd, 0.0)
                Else
                    CS_MrN_Case1 = M_cRd
                End If

                UF_R_Case2 = F_Ed_case2 / R_wRd

                If UF_R_Case2 > MP_lowerLimit Then
                    CS_MrN_Case2 = Max((Interaction_limit - RP_factor * UF_R_Case2) * M_cRd, 0.0)
                Else
                    CS_MrN_Case2 = M_cRd
                End If

                ' A capacity reduced to zero gives UF1 = 0 rather than dividing by zero.
                If CS_MrN_Case1 = 0.0 Then
                    UF1 = 0.0
                Else
                    UF1 = M_Ed_case1 / CS_MrN_Case1
                End If

                If CS_MrN_Case2 = 0.0 Then
                    UF2 = 0.0
                Else
                    UF2 = M_Ed_case2 / CS_MrN_Case2
                End If

                UF = Max(UF1, UF2)

            Else
                ' Example: M/M_cRd = 0.6 and F/R_wRd = 0.7 give 1.3 / 1.25 = 1.04 with the default
                ' web_crushing_uf.
                UF1 = (M_Ed_case1 / M_cRd + F_Ed_case1 / R_wRd) / web_crushing_uf
                UF2 = (M_Ed_case2 / M_cRd + F_Ed_case2 / R_wRd) / web_crushing_uf
                UF = Max(UF1, UF2)

            End If


            ' The reaction ratios and reduced capacities of the alternate path go back through
            ' ByRef arguments but are not written to strix.
            strix += "***  CS, web crushing and moment interaction" & vbLf
            strix += "MP_lowerLimit         =" & MP_lowerLimit & vbLf
            strix += "M_Ed_case1            =" & M_Ed_case1 & vbLf
            strix += "M_cRd                 =" & M_cRd & vbLf
            strix += "F_Ed_case1            =" & F_Ed_case1 & vbLf
            strix += "R_wRd                 =" & R_wRd & vbLf
            strix += "M_Ed_case2            =" & M_Ed_case2 & vbLf
            strix += "R_wRd                 =" & R_wRd & vbLf
            strix += "UF1                   =" & UF1 & vbLf
            strix += "UF2                   =" & UF2 & vbLf
            strix += "UF                    =" & UF & vbLf


        End Sub


        ''' <summary>
        ''' The serviceability version of the default web crushing interaction: the same linear sum
        ''' for two cases, but divided by 0.9 × web_crushing_uf.
        ''' </summary>
        Public Sub EC_SLS_slab_interaction_at_internal_support(ByVal M_EdSLS_case1 As Double, _
                                                                   ByVal F_EdSLS_case1 As Double, _
                                                                   ByVal M_EdSLS_case2 As Double, _
                                                                   ByVal F_EdSLS_case2 As Double, _
                                                                   ByVal M_cRd As Double, _
                                                                   ByVal R_wRd As Double, _
                                                                   ByRef UF As Double, _
                                                                   ByRef UF1 As Double, _
                                                                   ByRef UF2 As Double, _
                                                                   ByRef strix As String, _
                                                                   Optional web_crushing_uf As Double = 1.25)


            ' With the default 1.25 the divisor is 1.125, so sums of 0.6 + 0.5 = 1.1 give UF =
            ' 0.978.
            UF1 = (M_EdSLS_case1 / M_cRd + F_EdSLS_case1 / R_wRd) / (0.9 * web_crushing_uf)
            UF2 = (M_EdSLS_case2 / M_cRd + F_EdSLS_case2 / R_wRd) / (0.9 * web_crushing_uf)
            UF = Max(UF1, UF2)

            strix += "***  SLS slab interaction at internal support" & vbLf
            strix += "M_EdSLS_case          =" & M_EdSLS_case1 & vbLf
            strix += "F_EdSLS_case1         =" & F_EdSLS_case1 & vbLf
            strix += "M_EdSLS_case2         =" & M_EdSLS_case2 & vbLf
            strix += "M_cRd2                =" & M_cRd & vbLf
            strix += "R_wRd                 =" & R_wRd & vbLf
            strix += "UF                    =" & UF & vbLf
            strix += "UF1                   =" & UF1 & vbLf
            strix += "UF2                   =" & UF2 & vbLf

        End Sub

#End Region

    End Class

End Namespace
