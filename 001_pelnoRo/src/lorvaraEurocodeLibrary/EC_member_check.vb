' Runs steel-beam and composite-slab checks. Each public method takes section, material and load
' values, returns its results through ByRef arguments, appends intermediate values to the caller's
' out_data ArrayList and appends a readable trace to a ByRef log string. For the buckling path,
' CalcCombinedLTBAndTorsion calls CalcLTBProperties, which calls calcMcr and then
' CalcChi_LT_reductionFactForLTB, so Mcr and Mb_Rd exist before the torsion interaction uses them.
' Both composite-slab methods first call CalcEffectiveWidthOfSlab and then work from the summed
' width. out_data entries are told apart only by position, so the order of the Add calls is part
' of each method's contract.
Imports System.Math

Imports pelnoRo.lorvaraEurocodeTypes.beam.types

Namespace lorvaraEurocodeLibrary

    ''' <summary>
    ''' Declares no fields, so nothing carries over between calls: every input arrives as a
    ''' parameter and every result leaves through ByRef arguments, out_data or the log.
    ''' </summary>
    Public Class EC_member_check
        Implements IMember

        ''' <summary>
        ''' Gets Mcr from calcMcr and picks the major-axis modulus by section class. It forms the
        ''' slenderness sqrt(W·fy/Mcr), gets fi_LT and chi_LT from the buckling-curve routine, and
        ''' sets Mb = chi_LT·W·fy/gamma_M1. Mcr and Mb return ByRef. strix receives, in order, the
        ''' calcMcr block, the reduction-factor block and this method's summary.
        ''' </summary>
        Public Sub CalcLTBProperties(ByVal LTB_coeff As en_EC_LoadType,
                                     ByVal Mcr_equat_type As en_EC_Mcr_section_type,
                                     ByVal SectShape As en_EC_SectionShape,
                                     ByVal SectClass As en_EC_SectClassification_Class,
                                     ByVal Wply As Double, ByVal Wely As Double, ByVal Weffy As Double,
                                     ByVal fy As Double,
                                     ByVal sectDepth As Double,
                                     ByVal tf As Double, ByVal tw As Double,
                                     ByVal bt As Double, ByVal bb As Double,
                                     ByVal E As Double, ByVal Iz As Double,
                                     ByVal L As Double, ByVal Iw As Double, ByVal G As Double, ByVal It As Double,
                                     ByVal gamma_M1 As Double,
                                     ByVal shearCentrCtrlBtmFlange As Double,
                                     ByRef Mb As Double, ByRef Mcr As Double,
                                     ByRef strix As String,
                                     ByRef out_data As ArrayList,
                                     Optional ByVal tp As Double = -1, Optional ByVal bp As Double = -1) Implements IMember.CalcLTBProperties
            '--------------------------
            ' 
            ' PURPOSE: calculates Mcr and Mb
            '--------------------------			
            Dim a = shearCentrCtrlBtmFlange

            ' The shear-centre offset is handed to calcMcr, which subtracts it from the depth to
            ' place zg. tp and bp matter only for RHS, SHS and SFB shapes, where they add a plate
            ' term to the bottom-flange inertia.
            Mcr = calcMcr(SectShape, LTB_coeff, Mcr_equat_type, sectDepth,
                          tf, tw, bt, bb, E, Iz, L, Iw, G, It, a, strix, tp, bp)

            '---------------------------------------
            ' calculation of Mb
            '---------------------------------------
            Dim WyForMy_cr As Double = 0

            ' Class 1 and 2 take the plastic modulus, class 3 the elastic one and class 4 the
            ' effective one. Any other class value leaves the modulus at zero, which makes the
            ' slenderness zero and Mb zero.
            Select Case SectClass
                Case en_EC_SectClassification_Class.CLASS1, en_EC_SectClassification_Class.CLASS2
                    WyForMy_cr = Wply
                Case en_EC_SectClassification_Class.CLASS3
                    WyForMy_cr = Wely
                Case en_EC_SectClassification_Class.CLASS4
                    WyForMy_cr = Weffy
            End Select

            ' Non-dimensional slenderness: for example, W·fy equal to a quarter of Mcr gives
            ' sqrt(0.25) = 0.5. A zero Mcr makes the Double division give Infinity rather than
            ' raising an exception, and the Infinity carries into the reduction factor.
            Dim lambda_LT_dash As Double = Math.Sqrt(WyForMy_cr * fy / Mcr)
            '187-1
            Dim fi_LT As Double
            Dim chi_LT As Double
            ' curve starts as none and is set by the reduction-factor routine only for I/H and
            ' box-type shapes. It is not read again in this method.
            Dim curve As en_EC_BucklingCurve = en_EC_BucklingCurve.none
            CalcChi_LT_reductionFactForLTB(SectShape, sectDepth, bt, lambda_LT_dash,
                                           fi_LT, chi_LT, strix, curve)

            ' Design resistance. For example, chi_LT 0.884, W 1e-3 m³, fy 355e6 Pa and gamma_M1
            ' 1.0 give about 313.8e3 N·m, assuming consistent SI units as the Pa conversions
            ' elsewhere in the class imply.
            Mb = chi_LT * WyForMy_cr * fy / gamma_M1

            ' chi_LT followed by fi_LT are the two values this method adds. When called from
            ' CalcCombinedLTBAndTorsion, that method's own entries follow them in the same list.
            out_data.Add(chi_LT)
            out_data.Add(fi_LT)

            ' The summary is appended after the calcMcr and reduction-factor blocks that were
            ' already written to strix during this call, so earlier caller text is kept.
            strix = strix & "***  LTB properties" & vbLf
            strix = strix & "SIDS_CommonCalcs/EC_member_check/CalcLTBProperties" & vbLf
            strix = strix & "LTB_coeff             = " & LTB_coeff & vbLf
            strix = strix & "sectDepth             = " & sectDepth & vbLf
            strix = strix & "Iz                    = " & Iz & vbLf
            strix = strix & "chi_LT                = " & chi_LT & vbLf
            strix = strix & "fi_LT                 = " & fi_LT & vbLf
            strix = strix & "L                     = " & L & vbLf
            strix = strix & "Iw                    = " & Iw & vbLf
            strix = strix & "It                    = " & It & vbLf
            strix = strix & "Mcr                   = " & Mcr & vbLf
            strix = strix & "Mb(LTB resistance)    = " & Mb & vbLf
            strix = strix & "E                     = " & E & vbLf & vbLf

        End Sub

        ''' <summary>
        ''' Checks a beam under major-axis moment Mx together with a torque. It first obtains Mb_Rd
        ''' and the critical moment My_cr through CalcLTBProperties. It then evaluates two torsion
        ''' coefficients at midspan, converts them into a warping moment on the bottom flange and
        ''' combines everything into UF1 (buckling plus warping interaction) and UF2 (flange stress
        ''' over fy). phi, phi2, My_cr and Mb_Rd also return ByRef.
        ''' </summary>
        Public Sub CalcCombinedLTBAndTorsion(ByVal load_type As en_EC_LoadType, ByVal Mcr_equat_type As en_EC_Mcr_section_type, ByVal SectShape As en_EC_SectionShape,
                                             ByVal sectClass As en_EC_SectClassification_Class,
                                             ByVal Mx As Double,
                                             ByVal Wply As Double, ByVal Wely As Double, ByVal Weffy As Double,
                                             ByVal Wplz As Double, ByVal Welz As Double, ByVal Weffz As Double,
                                             ByVal fy As Double, ByVal gamma_M0 As Double, ByVal gamma_M1 As Double,
                                             ByVal sectdepth As Double,
                                             ByVal tf As Double, ByVal tw As Double,
                                             ByVal bt As Double, ByVal bb As Double,
                                             ByVal E As Double, ByVal Iz As Double, ByVal L As Double, ByVal Iw As Double, ByVal G As Double, ByVal It As Double,
                                             ByVal shearCentrCtrlBtmFlange As Double,
                                             ByVal MomentTorque As Double,
                                             ByVal ZyT As Double, ByVal ycg As Double,
                                             ByRef UF1 As Double, ByRef UF2 As Double,
                                             ByRef stri As String, ByRef phi As Double, ByRef phi2 As Double, ByRef MyT As Double, ByRef My_cr As Double, ByRef Mb_Rd As Double,
                                             ByRef out_data As ArrayList,
                                             Optional ByVal tp As Double = -1, Optional ByVal bp As Double = -1) Implements IMember.CalcCombinedLTBAndTorsion
            '-----------------------------------------------------------------------
            '
            ' PURPOSE:   Calculates effect of combined ltb and torsion
            ' RETUNRS:   phi, phi_2 are torsion coefficients
            '            My_cr, 183-1
            '            Mb_Rd, resistance of member to lateral-torsional buckling
            '
            '-----------------------------------------------------------------------

            '---------------------------------------------------------------------------------------
            ' Mpl_Rd/Mel_Rd:
            '
            ' EC1993-1-1: 6.3.2.1 (1)
            '---------------------------------------------------------------------------------------
            Dim WyForMy_cr = 0.0, WzForcrossSection = 0.0
            ' Both axes follow the same class rule as CalcLTBProperties. The y-modulus chosen here
            ' feeds only the stress check UF2, and the z-modulus feeds only the minor-axis
            ' resistance Mz_Rd.
            Select Case sectClass
                Case en_EC_SectClassification_Class.CLASS1, en_EC_SectClassification_Class.CLASS2
                    WyForMy_cr = Wply
                    WzForcrossSection = Wplz
                Case en_EC_SectClassification_Class.CLASS3
                    WyForMy_cr = Wely
                    WzForcrossSection = Welz
                Case en_EC_SectClassification_Class.CLASS4
                    WyForMy_cr = Weffy
                    WzForcrossSection = Weffz
            End Select

            '---------------------------------------------------------------------------------------
            ' resistance of member to lateral torsional buckling Mb_Rd
            '
            ' 1993-1-1: 6.3.2.1 (1)
            '---------------------------------------------------------------------------------------
            CalcLTBProperties(load_type, Mcr_equat_type, SectShape, sectClass, Wply, Wely, Weffy, fy, sectdepth, tf, tw, bt, bb,
                              E, Iz, L, Iw, G, It, gamma_M1, shearCentrCtrlBtmFlange, Mb_Rd, My_cr, stri, out_data, tp, bp)
            '---------------------------------------------------------------------------------------
            '
            ' 1993-1-1: 6.3.2.1 (1)
            '---------------------------------------------------------------------------------------
            '
            Dim My_Ed_y_z As Double = Mx

            Dim alpha_LT As Double = 0.0#
            ' This must follow the CalcLTBProperties call, which fills Mb_Rd and My_cr. For
            ' example, Mx 200e3 against Mb_Rd 313.8e3 gives 0.637. A zero Mb_Rd gives Infinity.
            Dim term1 As Double = My_Ed_y_z / Mb_Rd

            '---------------------------------------------------------------------------------------
            ' (6.63)
            '
            ' 1993-1-1 6.3.2.2 (1)
            '---------------------------------------------------------------------------------------
            '
            Dim term2 As Double = 0.0
            Dim term3 As Double = 0.0
            Dim D As Double = -1.0
            ' D is the lever arm that kappa later combines with the shear-centre offset. For I/H
            ' it is the distance between flange centroids, depth − tf. For box-type shapes it is
            ' depth − tf/2 − ycg. Any other shape keeps the initial −1.
            Select Case SectShape
                Case en_EC_SectionShape.IorH
                    D = sectdepth - tf
                Case en_EC_SectionShape.RHS, en_EC_SectionShape.SHS, en_EC_SectionShape.SFB
                    D = sectdepth - tf / 2 - ycg

                Case Else
            End Select

            Dim ecs As Double = shearCentrCtrlBtmFlange
            Dim MTQ As Double = MomentTorque
            ' The torsion coefficients are evaluated only at midspan, z1 = L/2.
            Dim z1 As Double = L / 2
            ' Torsional bending length sqrt(E·Iw/(G·It)). A zero It or G makes it Infinity, and a
            ' zero Iw makes it zero, which then divides z1 and L in the hyperbolic terms.
            Dim aa As Double = Math.Sqrt(E * Iw / G / It)

            '----------------------------------------------------------------------
            ' Torsion coefficients
            '----------------------------------------------------------------------
            phi = MTQ * aa ^ 2 / (G * It * L) * ((L / aa) ^ 2 / 2 * (z1 / L - (z1 / L) ^ 2) + Math.Cosh(z1 / aa) - Math.Tanh(L / (2 * aa)) * Math.Sinh(z1 / aa) - 1.0)

            ' With z1 = L/2, the term z1/L − (z1/L)² equals 0.25, and cosh x − tanh x·sinh x
            ' equals 1/cosh x. So phi above reduces to MTQ·aa²/(G·It·L)·(L²/(8·aa²) +
            ' sech(L/(2aa)) − 1), and phi2 reduces to |MTQ/(G·It·L)·(sech(L/(2aa)) − 1)|. sech is
            ' below 1 for positive L, so the bracket is negative; Abs makes phi2 nonnegative
            ' whatever the torque's sign, while phi keeps the sign of MTQ.
            phi2 = Math.Abs(MTQ / (G * It * L) * (-1.0 + Math.Cosh(z1 / aa) - Math.Tanh(L / (2 * aa)) * Math.Sinh(z1 / aa)))

            ' The curvature term scales phi2 by the lever arm less the shear-centre offset. For
            ' example, D 0.3 and ecs 0.1 give kappa = 0.2·phi2.
            Dim kappa As Double = phi2 * (D - ecs)

            '----------------------------------------------------------------------
            ' Bending moments on flange caused by load eccentricity
            '----------------------------------------------------------------------
            Dim Ifc_yT As Double = tf * bt ^ 3 / 12.0
            ' The top-flange inertia uses bt, and the bottom one uses bb. For box-type shapes the
            ' bottom inertia also includes the plate tp·bp³/12, so callers must pass tp and bp for
            ' those shapes. Only the bottom value drives M_wEd.
            Dim Ifc_yB As Double = -1.0
            Select Case SectShape
                Case en_EC_SectionShape.IorH
                    Ifc_yB = tf * bb ^ 3 / 12.0
                Case en_EC_SectionShape.RHS, en_EC_SectionShape.SHS, en_EC_SectionShape.SFB
                    Ifc_yB = tf * bb ^ 3 / 12 + tp * bp ^ 3 / 12
            End Select

            '--------------------------------------
            ' E * Ifc_y * phi_2.....
            '--------------------------------------
            Dim M_wEd As Double = E * Ifc_yB * kappa
            ' The flange warping resistance uses the top width: tf·bt²/4 is the plastic modulus of
            ' a tf-by-bt rectangle bent in its own plane, multiplied by fy.
            Dim M_wRk As Double = tf * bt ^ 2 * fy / 4.0
            ' Mz_Ed is fixed at zero, so kzw below evaluates to exactly 1 and Mz_Rd affects
            ' nothing else.
            Dim Mz_Ed As Double = 0.0
            Dim Mz_rk As Double = WzForcrossSection * fy
            Dim Mz_Rd As Double = Mz_rk / gamma_M0
            Dim kw, kzw, k_alpha As Double
            Dim M_wRd As Double = M_wRk / gamma_M0
            ' kw falls linearly with the warping utilisation. For example, M_wEd at half of M_wRd
            ' gives 0.7 − 0.1 = 0.6.
            kw = 0.7 - 0.2 * M_wEd / M_wRd

            '--------------------------------------------------------------------------
            ' k_zw - 1993-1-1: table 6.4
            '--------------------------------------------------------------------------
            kzw = 1.0 - Mz_Ed / Mz_Rd

            '--------------------------------------------------------------------------
            ' k_alpha - 1993-1-1: table 6.4
            '--------------------------------------------------------------------------
            k_alpha = 1.0 / (1.0 - My_Ed_y_z / My_cr)

            ' k_alpha = 1/(1 − My_Ed/Mcr) grows as the moment approaches Mcr: My_Ed = Mcr/2 gives
            ' 2, equality gives Infinity and a moment above Mcr makes it negative. Continuing the
            ' example, kw 0.6 × kzw 1 × k_alpha 2 × utilisation 0.5 gives term3 = 0.6.
            term3 = kw * kzw * k_alpha * M_wEd / M_wRd

            ' In the running example, term1 0.637 plus term3 0.6 gives UF1 ≈ 1.237, since term2 is
            ' zero.
            UF1 = term1 + term2 + term3
            '---------------------------------------------------------
            ' 1993-1-1 : 7.4.1 (1),   EN 1993-1.5 : 5.3 (11) (E)
            '---------------------------------------------------------
            Dim Wz_flange As Double = tf * bt ^ 2 / 6.0
            ' The flange-tip stress adds the major-axis bending stress to the warping moment over
            ' the flange's elastic modulus tf·bt²/6. UF2 divides by fy with no partial factor.
            Dim sigma_total As Double = My_Ed_y_z / WyForMy_cr + M_wEd / Wz_flange
            UF2 = sigma_total / fy

            ' Sixteen entries follow, in the order written, after the two from CalcLTBProperties.
            ' So if out_data started empty, phi2 sits at index 2 and My_Ed_y_z at index 17.
            out_data.Add(phi2)
            out_data.Add(kappa)

            out_data.Add(Ifc_yB)
            out_data.Add(M_wEd)
            out_data.Add(kw)
            out_data.Add(kzw)
            out_data.Add(k_alpha)
            out_data.Add(M_wRd)
            out_data.Add(Mb_Rd)

            out_data.Add(UF1)
            out_data.Add(UF2)

            out_data.Add(sigma_total)
            out_data.Add(fy)
            out_data.Add(WyForMy_cr)
            out_data.Add(Wz_flange)
            out_data.Add(My_Ed_y_z)


            ' This trace block comes after the blocks that CalcLTBProperties and its helpers
            ' appended during the call above.
            stri = stri & vbLf
            stri = stri & "***  CalcCombinedLTBAndTorsion:" & vbLf
            stri = stri & "SIDS_CommonCalcs/EC_member_check/CalcCombinedLTBAndTorsion" & vbLf
            stri = stri & "section class         = " & sectClass & vbLf
            stri = stri & "G                     = " & G & vbLf
            stri = stri & "E                     = " & E & vbLf
            stri = stri & "shear centre          = " & shearCentrCtrlBtmFlange & vbLf
            stri = stri & "Mx                    = " & Mx & vbLf
            stri = stri & "Wply                  = " & Wply & vbLf
            stri = stri & "Wely                  = " & Wely & vbLf
            stri = stri & "Wplz                  = " & Wplz & vbLf
            stri = stri & "Welz                  = " & Welz & vbLf
            stri = stri & "gamma_M0              = " & gamma_M0 & vbLf
            stri = stri & "gamma_M1              = " & gamma_M1 & vbLf
            stri = stri & "sect depth            = " & sectdepth & vbLf
            stri = stri & "tf                    = " & tf & vbLf
            stri = stri & "tw                    = " & tw & vbLf
            stri = stri & "bt                    = " & bt & vbLf
            stri = stri & "bb                    = " & bb & vbLf
            stri = stri & "E                     = " & E & vbLf
            stri = stri & "Wy                    = " & WyForMy_cr & vbLf
            stri = stri & "fy                    = " & fy & vbLf
            stri = stri & "My_Ed                 = " & My_Ed_y_z & vbLf
            stri = stri & "alpha_LT              = " & alpha_LT & vbLf
            stri = stri & "term1                 = " & term1 & vbLf
            stri = stri & "term2                 = " & term2 & vbLf
            stri = stri & "ecs                   = " & ecs & vbLf
            stri = stri & "MTQ                   = " & MTQ & vbLf
            stri = stri & "z1                    = " & z1 & vbLf
            stri = stri & "aa                    = " & aa & vbLf
            stri = stri & "phi2                  = " & phi2 & vbLf
            stri = stri & "kappa                 = " & kappa & vbLf
            stri = stri & "Ifc                   = " & Ifc_yT & vbLf
            stri = stri & "M_wEd                 = " & M_wEd & vbLf
            stri = stri & "M_wRk                 = " & M_wRk & vbLf
            stri = stri & "Mz_Ed                 = " & Mz_Ed & vbLf
            stri = stri & "Mz_rk                 = " & Mz_rk & vbLf
            stri = stri & "kw                    = " & kw & vbLf
            stri = stri & "kzw                   = " & kzw & vbLf
            stri = stri & "k_alpha               = " & k_alpha & vbLf
            stri = stri & "term3                 = " & term3 & vbLf
            stri = stri & "Wz_flange             = " & Wz_flange & vbLf
            stri = stri & "UF1 (ltb + TQ)        = " & UF1 & vbLf
            stri = stri & "sigma_total           =  My_Ed / Wy + M_wEd / Wz_flange" & vbLf
            stri = stri & "sigma_total           = " & sigma_total & vbLf
            stri = stri & "UF2 (local)           = " & UF2 & vbLf & vbLf

        End Sub

        ''' <summary>
        ''' Each side's width is the smaller of SPAN/n_th and half the spacing BS to the neighbour.
        ''' Within the end quarters of the span it tapers linearly toward b0 times that width at the
        ''' support, and in the middle half it equals the full width. beff_full is the sum of both
        ''' sides, and all three results return ByRef.
        ''' </summary>
        Public Sub CalcEffectiveWidthOfSlab(ByVal n_th As Integer,
                                            ByVal SPAN As Double,
                                            ByVal BS1 As Double,
                                            ByVal BS2 As Double,
                                            ByVal x_coord As Double,
                                            ByRef beff1 As Double,
                                            ByRef beff2 As Double,
                                            ByRef beff_full As Double,
                                            ByRef strix As String) Implements IMember.CalcEffectiveWidthOfSlab
            '======================================================================
            '
            '  PURPOSE:    Calculates effective width of concrete flange
            '  RETURNS:    beff1          effective width of left side of slab
            '              beff2          effective width of right side of slab
            '              beff_full      effective width of left and right side
            '              strix          string Log
            '
            '  REFERENCE: EN 1994-1-1 5.4.1.2, eq.5.2., (5.3)
            '
            '  NOTE: None
            '
            '  Change for uneven effective lengths
            '
            '======================================================================

            '-----------------------------------------------------------------------------
            ' 5.4.1.2.(4), eq.1
            '-----------------------------------------------------------------------------
            Dim bc1 As Double = Math.Min(SPAN / n_th, BS1 / 2)
            ' Example: SPAN 8000, n_th 8 and BS1 3000 give bc1 = min(1000, 1500) = 1000. A zero
            ' n_th makes SPAN/n_th Infinity, so the half-spacing governs.
            Dim bc2 As Double = Math.Min(SPAN / n_th, BS2 / 2)
            '-----------------------------------------------------------------------------
            ' 5.4.1.2.(5), eq.2
            '-----------------------------------------------------------------------------
            Dim b0_beff1 As Double = Math.Min(0.55 + 0.025 * SPAN / bc1, 1.0)
            ' The support fraction b0 grows with SPAN/bc and is capped at 1. In the example, 0.55
            ' + 0.025·8000/1000 = 0.75. Whenever bc = SPAN/n_th, b0 depends only on n_th: 0.75 for
            ' n_th 8 and 0.95 for n_th 16.
            Dim b0_beff2 As Double = Math.Min(0.55 + 0.025 * SPAN / bc2, 1.0)

            '============================================================================
            ' eq.3
            '============================================================================
            '
            If x_coord <= 0.25 * SPAN Then
                ' In the example, x 1000 gives 1000·(0.75 + 4·0.25·1000/8000) = 875. At x = 0 the
                ' width is 750, and at x = 2000 it reaches 1000, matching the middle branch
                ' without a jump.
                beff1 = bc1 * (b0_beff1 + 4 * (1.0 - b0_beff1) * x_coord / SPAN)
                beff2 = bc2 * (b0_beff2 + 4 * (1.0 - b0_beff2) * x_coord / SPAN)
            ElseIf x_coord >= 0.75 * SPAN Then
                ' This mirrors the left end, measured from the right support. An x_coord beyond
                ' SPAN makes SPAN − x negative and pushes the width below b0·bc.
                beff1 = bc1 * (b0_beff1 + 4 * (1.0 - b0_beff1) * (SPAN - x_coord) / SPAN)
                beff2 = bc2 * (b0_beff2 + 4 * (1.0 - b0_beff2) * (SPAN - x_coord) / SPAN)
            Else
                beff1 = bc1
                beff2 = bc2
            End If

            beff_full = beff1 + beff2

            '------------------------------------------------------------------------------------------------
            ' Record input and output values to the log
            '------------------------------------------------------------------------------------------------
            strix = strix & "***  Effective width of slab" & vbLf
            ' The log records only the three widths, not bc, b0 or x_coord.
            strix = strix & "SIDS_CommonCalcs/EC_member_check/CalcEffectiveWidthOfSlab" & vbLf
            strix = strix & "beff1                 = " & beff1 & vbLf
            strix = strix & "beff2                 = " & beff2 & vbLf
            strix = strix & "Be                    = " & beff_full & vbLf

        End Sub

        '******************************************************************************
        '
        '   PURPOSE:    Calculates plastic moment resistance and resisting compressive
        '               force of composite section MpaRd
        '
        '   RETURNS:    Nc              compression force of concrete slab
        '               Nc1             compression force of concrete slab
        '               Nc2             compression force of concrete slab
        '               out_data        Saves data needed by other calculations
        '                               for instance Ds, Beffx, Nc, Fbond
        '               strix           logs calculation data
        '
        '   REFERENCE: EC1994-1-1: 6.2.1
        '
        '******************************************************************************
        Public Sub CalcPlasticMomentResistOfCompositeASB(ByVal depthConcreteSlab As Double,
                                                         ByVal deckDepth As Double,
                                                         ByVal BS1 As Double,
                                                         ByVal BS2 As Double,
                                                         ByVal Load_coord As Double,
                                                         ByVal bt As Double, ByVal tf As Double, ByVal d As Double, ByVal r As Double,
                                                         ByVal tw As Double,
                                                         ByVal x_coord As Double,
                                                         ByVal fsb As Double, ByVal fck As Double, ByVal gamma_c As Double,
                                                         ByVal span As Double,
                                                         ByRef Nc1 As Double, ByRef Nc2 As Double,
                                                         ByRef out_data As ArrayList,
                                                         ByRef Nc As Double, ByRef strix As String) Implements IMember.CalcPlasticMomentResistOfCompositeASB

            ' dpth_fillets is the web depth clear of flanges and fillets. Adding 2r back in fbond
            ' gives d − 2tf, so the bonded length is bt + d − tf − 0.5·tw. For example, bt 300, d
            ' 300, tf 20 and tw 10 give 575, which is then multiplied by x_coord and the bond
            ' stress fsb.
            Dim dpth_fillets As Double = d - 2 * tf - 2 * r
            Dim fbond As Double = (bt + tf + (dpth_fillets + 2 * r) - 0.5 * tw) * x_coord * fsb

            ' Design concrete strength; for example, fck 30e6 with gamma_c 1.5 gives 20e6.
            Dim fcd As Double = fck / gamma_c

            ' Ds is the concrete depth above the deck, and it is used as the flange thickness in
            ' both compression forces.
            Dim Ds As Double = depthConcreteSlab - deckDepth

            ' CalcEffectiveWidthOfSlab fills BeffL and BeffR with n_th fixed at 16, so each side
            ' is capped at span/16 and b0 is 0.95 when that cap governs. Only their sum Beffx is
            ' used afterwards.
            Dim Beffx As Double
            Dim BeffL As Double
            Dim BeffR As Double
            '----------------------------------------------------------------------------
            ' Calculation of effective breadth of concrete flange
            '
            ' 1994-1-1: (5.2) clauses 2.4.1.2 (3), (4), (5) (6)
            '----------------------------------------------------------------------------
            CalcEffectiveWidthOfSlab(16, span, BS1, BS2, x_coord, BeffL, BeffR, Beffx, strix)

            '----------------------------------------------------------------------------
            ' Compression force of concrete flange per unit length
            '
            ' DIN 1994-1-1: (6.7), 6.2.1.2; DIN 1994-1-1/NA 1.5 NCI NA.2.4; eq.16-2
            '----------------------------------------------------------------------------
            Nc1 = 0.85 * fcd * Ds * Beffx

            '-----------------
            Dim theta_f_rad As Double = Math.PI / 4
            Dim deltax As Double = Load_coord
            ' fck is divided by 1e6 to convert Pa to N/mm² before the /250. For example, fck 30e6
            ' gives 0.6·(1 − 0.12) = 0.528.
            Dim ni As Double = 0.6 * (1.0 - (fck / 1000000.0 / 250.0))
            ' With the strut angle fixed at 45°, sin·cos = 0.5, so Nc2 reduces to
            ' Ds·Load_coord·ni·fcd, with Load_coord entering as the length over which the force
            ' develops.
            Nc2 = 2 * Ds * deltax * ni * fcd * Math.Sin(theta_f_rad) * Math.Cos(theta_f_rad)

            ' The smaller of the flange crushing force Nc1 and the strut-limited Nc2 governs. Both
            ' also return ByRef, so the caller can see which one controlled.
            Nc = Math.Min(Nc1, Nc2)

            '----------------------------------------------------------------------------
            ' Save data for later use in connections and T-stub calculations
            '----------------------------------------------------------------------------
            out_data.Add(Ds)
            ' With the Ds entry just above, this method appends four values in the order Ds,
            ' Beffx, Nc, fbond.
            out_data.Add(Beffx)

            out_data.Add(Nc)

            out_data.Add(fbond)

            '----------------------------------------------------------------------------
            ' Record input and output values to the log
            '----------------------------------------------------------------------------
            strix = strix & vbLf
            strix = strix & "***  CalcPlasticMomentResistOfCompositeASB:" & vbLf
            strix = strix & "SIDS_CommonCalcs/EC_member_check/CalcPlasticMomentResistOfCompositeASB" & vbLf
            strix = strix & "dpth_fillets          = " & dpth_fillets & vbLf
            strix = strix & "bt                    = " & bt & vbLf
            strix = strix & "tf                    = " & tf & vbLf
            strix = strix & "r                     = " & r & vbLf
            strix = strix & "tw                    = " & tw & vbLf
            strix = strix & "fsb                   = " & fsb & vbLf
            strix = strix & "x_coord               = " & x_coord & vbLf
            strix = strix & "Fbond                 = " & fbond & vbLf
            strix = strix & "Beffx                 = " & Beffx & vbLf
            strix = strix & "Ds                    = " & Ds & vbLf
            strix = strix & "fcd                   = " & fcd & vbLf
            strix = strix & "Nc1                   = " & Nc1 & vbLf
            strix = strix & "theta_f_rad           = " & theta_f_rad & vbLf
            strix = strix & "deltax                = " & Load_coord & vbLf
            strix = strix & "fck                   = " & fck & vbLf
            strix = strix & "ni                    = " & ni & vbLf
            strix = strix & "Nc2                   = " & Nc2 & vbLf
            strix = strix & "Nc                    = " & Nc & vbLf & vbLf

        End Sub

        '*******************************************************************************
        '
        '  PURPOSE:    Calculates elastic critical moment Mcr
        '  RETURNS:    Mcr                    Calculated elastic critical moment
        '
        '  REFERENCE: None
        '
        '  NOTE: None
        '
        '*******************************************************************************
        Private Function calcMcr(ByVal SectShape As en_EC_SectionShape, ByVal LTB_coeff As en_EC_LoadType,
                                 ByVal Mcr_equat_type As en_EC_Mcr_section_type,
                                 ByVal sectDepth As Double,
                                 ByVal tf As Double, ByVal tw As Double,
                                 ByVal bt As Double, ByVal bb As Double,
                                 ByVal E As Double, ByVal Iz As Double,
                                 ByVal L As Double, ByVal Iw As Double, ByVal G As Double, ByVal It As Double,
                                 ByVal shearCentrCtrlBtmFlange As Double,
                                 ByRef strix As String,
                                 Optional ByVal tp As Double = -1, Optional ByVal bp As Double = -1) As Double
            '--------------------------
            ' 
            ' PURPOSE: calculates Mcr
            '--------------------------			

            Dim C1, C2, C3 As Double
            ' The coefficients C1, C2 and C3 depend only on the load arrangement. An unlisted load
            ' type leaves all three at zero, which makes Mcr zero and the slenderness in
            ' CalcLTBProperties infinite.
            Select Case LTB_coeff

                Case en_EC_LoadType.PointLoadAtMidSpan, en_EC_LoadType.OnePointLoadSomewhere
                    C1 = 1.35
                    C2 = 0.59
                    C3 = 0.411

                Case en_EC_LoadType.TwoSymmetricalPointLoads
                    C1 = 1.04
                    C2 = 0.42
                    C3 = 0.562

                Case en_EC_LoadType.UDL_only
                    C1 = 1.127
                    C2 = 0.45
                    C3 = 0.525

                Case en_EC_LoadType.UDL_plus_PL
                    C1 = 1.0
                    C2 = 0.42
                    C3 = 1.0

            End Select
            '-----------------------------------------------------------------------
            ' equation on TGB 2.1b
            '-----------------------------------------------------------------------
            Dim Mcr As Double = C1 * PI ^ 2 * E * Iz / (L ^ 2)

            ' Mcr already holds the base value C1·π²·E·Iz/L². The branch below multiplies it by a
            ' bracket that depends on whether the section is closed or open.
            Dim Ifc, Ift, psi_f, zj, zg, za, zs As Double

            '-----------------------------------------------------------------------
            '  C2 * zj  - 1993-1-1: 183-1 equation
            '-----------------------------------------------------------------------

            If Mcr_equat_type = en_EC_Mcr_section_type.closed_section Then
                '------------------------------------------------------------------------------
                ' equation on TGB 2.1 (a)
                '------------------------------------------------------------------------------
                C2 = 0.0
                C3 = 0.0

                ' For closed sections the bracket is sqrt(G·It·L²/(π²·E·Iz)), so Mcr becomes
                ' C1·(π/L)·sqrt(E·Iz·G·It), with no warping term. Setting C2 and C3 to zero above
                ' only changes what the log shows.
                Dim t As Double = G * It * L ^ 2.0 / Math.PI ^ 2 / E / Iz
                Mcr *= Math.Sqrt(t)

            Else
                ' Ifc comes from the top width bt, and Ift from the bottom width bb, plus a plate
                ' term for box-type shapes. Any other shape leaves Ift at zero, which gives psi_f
                ' = 1.
                Ifc = tf * bt ^ 3 / 12
                Select Case SectShape
                    Case en_EC_SectionShape.IorH
                        Ift = tf * bb ^ 3 / 12
                    Case en_EC_SectionShape.RHS, en_EC_SectionShape.SHS, en_EC_SectionShape.SFB
                        Ift = tf * bb ^ 3 / 12 + tp * bp ^ 3 / 12

                End Select

                ' psi_f lies between −1 and 1 for positive inertias. For example, Ifc equal to
                ' twice Ift gives 1/3.
                psi_f = ((Ifc - Ift) / (Ifc + Ift))
                ' zs = zg − za simplifies to tf/2 minus the shear-centre offset, so it does not
                ' depend on sectDepth. For example, tf 20 and an offset of 150 give zs = −140.
                zg = sectDepth - shearCentrCtrlBtmFlange - tf / 2
                za = (sectDepth - tf)
                zs = zg - za

                ' A positive psi_f (larger top flange) gets the 0.8 factor: psi_f 1/3 with za 280
                ' gives zj ≈ 37.3. A negative psi_f uses psi_f·za/2 unreduced.
                If (psi_f >= 0.0) Then
                    zj = 0.8 * psi_f * za / 2
                Else
                    zj = psi_f * za / 2
                End If


                ' The mono-symmetry term is added under the root and then subtracted, so a
                ' positive C2·zs − C3·zj lowers Mcr and a negative one raises it. With zs and zj
                ' both zero, the bracket is sqrt(Iw/Iz + G·It·L²/(π²·E·Iz)).
                Dim tmp As Double = Iw / Iz + G * It * L ^ 2 / PI ^ 2 / E / Iz + (C2 * zs - C3 * zj) ^ 2
                Dim tmp2 As Double = C2 * zs - C3 * zj

                Mcr *= (Math.Sqrt(tmp) - tmp2)
            End If

            ' On the closed-section path Ifc, Ift, psi_f and the z values are never assigned, so
            ' the log shows them as zero.
            strix = strix & vbLf
            strix = strix & "***  CalcMcr:" & vbLf
            strix = strix & "SIDS_CommonCalcs/EC_member_check/CalcMcr" & vbLf
            strix = strix & "C1                    = " & C1 & vbLf
            strix = strix & "C2                    = " & C2 & vbLf
            strix = strix & "C3                    = " & C3 & vbLf
            strix = strix & "Ifc                   = " & Ifc & vbLf
            strix = strix & "Ift                   = " & Ift & vbLf
            strix = strix & "psi_f                 = " & psi_f & vbLf
            strix = strix & "sectDepth             = " & sectDepth & vbLf
            strix = strix & "zj                    = " & zj & vbLf
            strix = strix & "zs                    = " & zs & vbLf
            strix = strix & "za                    = " & za & vbLf
            strix = strix & "zj                    = " & zj & vbLf
            strix = strix & "Mcr                   = " & Mcr & vbLf & vbLf

            Return Mcr

        End Function

        ''' <summary>
        ''' Chooses an imperfection factor from the section shape and the depth-to-top-width ratio,
        ''' then applies the phi/chi reduction formula. chi_LT is capped at 1. fi_LT, chi_LT and the
        ''' chosen curve return ByRef.
        ''' </summary>
        Private Sub CalcChi_LT_reductionFactForLTB(ByVal sectType As en_EC_SectionShape, ByVal sectDepth As Double, ByVal bt As Double,
                                                   ByVal lambda_LT_dash As Double,
                                                   ByRef fi_LT As Double, ByRef chi_LT As Double,
                                                   ByRef strix As String,
                                                   ByRef curve As en_EC_BucklingCurve)
            '
            ' PURPOSE:   Calculates Chi_LT reduction factor for lateral torsional
            '            buckling according to Eurocode 3.
            '
            ' RETUNRS:   Chi_LT          Reduction factor,
            '            fi_LT           Value
            '
            ' 1993-1-1: 6.3.2.2
            '
            '*******************************************************************************
            Dim alpha As Double
            Dim curveName As String = String.Empty
            Select Case sectType
                Case en_EC_SectionShape.IorH
                    If sectDepth / bt <= 2 Then
                        curve = en_EC_BucklingCurve.Curve_A
                        curveName = "Curve A"
                        alpha = 0.21
                    Else
                        curve = en_EC_BucklingCurve.Curve_B
                        curveName = "Curve B"
                        alpha = 0.34
                    End If
                Case en_EC_SectionShape.RHS, en_EC_SectionShape.SHS, en_EC_SectionShape.SFB
                    If sectDepth / bt <= 2 Then
                        curve = en_EC_BucklingCurve.Curve_B
                        curveName = "Curve B"
                        alpha = 0.34
                    Else
                        curve = en_EC_BucklingCurve.Curve_C
                        curveName = "Curve C"
                        alpha = 0.49
                    End If
                ' Any other shape leaves alpha at its default of zero and curve as passed in, so
                ' no imperfection term enters fi_LT.
                Case Else
            End Select

            '-------------------------------------------------------------------------------------------------------------------------
            '  6.3.2.2 (2)
            '-------------------------------------------------------------------------------------------------------------------------

            fi_LT = 0.5 * (1 + alpha * (lambda_LT_dash - 0.2) + lambda_LT_dash ^ 2)
            ' Worked example: lambda 0.5 with alpha 0.34 gives fi_LT = 0.676 and chi_LT = 1/(0.676
            ' + 0.455) ≈ 0.884. At lambda 0.2 the alpha term vanishes and chi is exactly 1; below
            ' 0.2 the raw value exceeds 1 and Min caps it.
            chi_LT = Math.Min(1.0, 1 / (fi_LT + Math.Sqrt(fi_LT ^ 2 - lambda_LT_dash ^ 2)))

            strix = strix & vbLf
            strix = strix & "***  Chi_LT Reduction factor:" & vbLf
            strix = strix & "SIDS_CommonCalcs/EC_member_check/CalcChi_LT_reductionFactForLTB" & vbLf
            strix = strix & "Curve                 = " & curveName & vbLf
            strix = strix & "alpha_LT              = " & alpha & vbLf
            strix = strix & "fi_LT                 = " & fi_LT & vbLf
            strix = strix & "chi_LT                = " & chi_LT & vbLf & vbLf

        End Sub

        '******************************************************************************
        '
        '   PURPOSE:    Calculates transverse reinforcement ratio, check that
        '               resistance of concrete compression force is exceeded and
        '               rho_s.f_syrk more or equal than 0.08*SQRT(f_ck/fy)
        '
        '   RETURNS:    rho_s           Transverse reinforcement ratio    (6.44)
        '               UF              Check value
        '
        '   NOTE: Ds      = distance between planes of shear connection over
        '                   which a uniform longitudinal shear is assumed to
        '                   develop
        '         Nq      = effective design shear force of shear connector
        '
        '   REFERENCE: 6.2.4.3; (6.43)
        '
        '******************************************************************************

        Public Sub CalcTransverseReinforcementRatio(ByVal n_th As Integer,
                                                    ByVal span As Double,
                                                    ByVal fck As Double, ByVal fyrk As Double, ByVal fy As Double,
                                                    ByVal Asf As Double, ByVal gamma_s As Double, ByVal gamma_c As Double,
                                                    ByVal hf As Double, ByVal bs1 As Double, ByVal bs2 As Double,
                                                    ByVal x_coord As Double,
                                                    ByRef beff1 As Double, ByRef beff2 As Double,
                                                    ByRef UF As Double, ByRef reinf_ratio As Double, ByRef strix As String,
                                                    ByRef out_data As ArrayList,
                                                    Optional ByVal Ds As Double = Double.MaxValue,
                                                    Optional ByVal Nq As Double = Double.MaxValue) Implements IMember.CalcTransverseReinforcementRatio

            '-----------------------------------------------------------------------------
            ' minimum reinforcement equation, (6.44)
            ' minimum reinforcement b2
            '-----------------------------------------------------------------------------
            Dim reinfLimit As Double = 0.08 * Math.Sqrt(fck / 1000000.0) / (fyrk / 1000000.0)

            '-----------------------------------------------------------------------------
            ' EC1993-1-1: 6.2.1.2 (4), Table 3.1
            ' fck = concrete strength
            ' gamma_c = design value of the material property DIN1992-1-1/NA 2.4.1.4 NCI: Table 2.1 (DE)
            '-----------------------------------------------------------------------------
            Dim fcd As Double = fck / gamma_c

            '------------------------------------------------------------------------------------------
            '  EC1994-1-1:6.2.4.3 Bullet 1, (6.43)
            '  f_sy,rk = characteristic value of yield strength of reinforcement
            '  gamma_s = reinforcement partial factor
            '------------------------------------------------------------------------------------------
            Dim fsyd As Double = fyrk / gamma_s
            'NOTE:
            'Ds = distance between planes of shear connection over which a uniform longitudinal
            '     shear is assumed to develop 
            If Ds = Double.MaxValue Then
                ' Double.MaxValue means Ds was not supplied, so the slab depth hf is used instead.
                ' Nq uses the same marker: left at that value, Math.Min picks Nc, and deltaFd
                ' becomes Nc/2.
                Ds = hf
            End If
            '--------------------------------
            ' Effective flange width
            ' EC1994-1-1: 6.2.4.3 figure 6.13
            '--------------------------------
            Dim Beffx As Double = 0.0
            ' beff1 and beff2 go back to the caller as computed. Their sum Beffx sets Nc =
            ' 0.85·fcd·Ds·Beffx; the smaller of Nc and Nq is then halved and spread over hf times
            ' half the span to give the longitudinal shear stress niEd.
            CalcEffectiveWidthOfSlab(n_th, span, bs1, bs2, x_coord, beff1, beff2, Beffx, strix)

            '----------------------------------------------------------------------------
            ' Compression force of concrete flange per unit length
            '
            ' DIN 1994-1-1/NA 1.5 NCI NA.2.4; eq.16-2
            '----------------------------------------------------------------------------
            Dim Nc As Double = 0.85 * fcd * Ds * Beffx

            '-----------------------------------------------------------------------------
            ' EC1994-1-1: 6.2.4.3 ; (6.41)
            '-----------------------------------------------------------------------------
            Dim deltaFd As Double = Math.Min(Nc, Nq) / 2.0

            '-----------------------------------------------------------------------------
            ' Length of beam segment in consideration
            ' EC1993-1-1: 6.2.4.3 figure 6.13
            '-----------------------------------------------------------------------------
            Dim deltax As Double = span / 2.0

            '-----------------------------------------------------------------------------
            ' Shear stress scrubbed in the slab
            ' EC1994-1-1: 6.2.4.3; (6.40)
            '-----------------------------------------------------------------------------
            Dim niEd As Double = deltaFd / (hf * deltax)

            'theta in rad
            Dim theta As Double = 26.5 * Math.PI / 180.0

            '-----------------------------------------------------------------------------
            ' Determining of transverse reinforcement ratio
            ' EC1994-1-1: 6.2.4.3; (6.42)
            '-----------------------------------------------------------------------------
            reinf_ratio = (niEd * hf / (1.0 / Math.Tan(theta))) / fsyd

            '----------------------------------------------------------
            ' maximum compressive strength factor
            ' EC1994-1-1: 6.2.4.3; (6.42)
            ' EC1992-1-1: 6.2.4(4); eq.(6.6N), fck in N/mm2
            '----------------------------------------------------------
            Dim nlt As Double = 0.6 * (1 - fck / 1000000.0 / 250)

            '----------------------------------------------------------
            ' Resistance of concrete compression struts
            ' EC1994-1-1: 6.2.4.3; (6.39)
            '----------------------------------------------------------
            UF = niEd / (nlt * fcd * Math.Sin(theta) * Math.Cos(theta))

            ' Other values computed above: reinfLimit is 0.08·sqrt(fck)/fyrk with both converted
            ' to N/mm², so fck 30e6 and fyrk 500e6 give about 0.000876. reinf_ratio divides
            ' niEd·hf by cot θ, which is the same as multiplying by tan 26.5° ≈ 0.499, and then
            ' divides by fsyd. UF divides niEd by nlt·fcd·sinθ·cosθ, where sinθ·cosθ ≈ 0.399; for
            ' example, fcd 20e6 and nlt 0.528 give a denominator of about 4.21e6.
            out_data.Add(reinfLimit)

            out_data.Add(fcd)

            out_data.Add(fsyd)

            ' Fifteen entries are appended in all, in the order written here, from reinfLimit
            ' through UF. reinfLimit reaches the caller only through this list.
            out_data.Add(fck)
            out_data.Add(Ds)
            out_data.Add(Beffx)

            out_data.Add(Nc)
            out_data.Add(deltaFd)

            out_data.Add(deltax)
            out_data.Add(niEd)
            out_data.Add(theta)
            out_data.Add(hf)
            out_data.Add(reinf_ratio)

            out_data.Add(nlt)
            out_data.Add(UF)


            ' Trace block written after the effective-width block that CalcEffectiveWidthOfSlab
            ' appended earlier in this call.
            strix = strix & vbLf
            strix = strix & "***  Transverse reinforcement ratio:" & vbLf
            strix = strix & "SIDS_CommonCalcs/EC_member_check/CalcTransverseReinforcementRatio" & vbLf
            strix = strix & "fcd                   = " & fcd & vbLf
            strix = strix & "Ds                    = " & Ds & vbLf
            strix = strix & "Beffx                 = " & Beffx & vbLf
            strix = strix & "Nc                    = " & Nc & vbLf
            strix = strix & "deltaFd               = " & deltaFd & vbLf
            strix = strix & "deltax                = " & deltax & vbLf
            strix = strix & "niEd                  = " & niEd & vbLf
            strix = strix & "hf                    = " & hf & vbLf
            strix = strix & "reinf_ratio           = " & reinf_ratio & vbLf
            strix = strix & "theta                 = " & theta & vbLf
            strix = strix & "UF(concrete resistance of compression struts) = " & UF & vbLf & vbLf

        End Sub
    End Class

End Namespace
