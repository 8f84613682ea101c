' Computes construction-stage forces and deflections of the profiled deck, and normal-stage forces
' and deflections of the composite slab, and writes them into the shared CS, NS, Fire, Deck and
' Slab records. There are three construction-stage paths: closed-form coefficients multiplied by
' the effective span, the imported IEM solver over two or three spans with five patch positions, a
' ponding check and moment redistribution, or an equal two-span solver whose hogging stiffness is
' updated from the shear. The normal-stage routine superposes shear, moment and deflection from
' the UDL and from each additional line or area load, using Macaulay brackets through delta, on a
' grid along the effective span. calcCSForces must run before calcNSForces, because the
' prop-removal deflection reads CS.Vpr. NS.Av is reset by calcNSForces and then accumulated by
' every calcMV_Trap call.
Imports pelnoRo.lorvaraEurocodeSupportCalcs

''' <summary>
''' Holds main analysis routines
''' </summary>
''' <remarks></remarks>
Public Module modANAL2

    ''' <summary>
    ''' Computes the construction-stage clear span, effective span and span count from its arguments
    ''' and returns them through the last three ByRef parameters. Widths are divided by 1000 before
    ''' they are subtracted, so they are given at a thousand times the scale of member_span.
    ''' </summary>
    Public Sub calcCSLeff(ByVal span_type As Integer, ByVal Deck_bearingW As Double, ByVal Deck_h As Double, _
                                ByVal member_span As Double, ByVal deck_prop As Integer, ByVal Support_Width As Double, _
                                      ByVal prop_Width As Double, ByRef nospans As Double, ByRef clearspan As Double, ByRef Leff_C As Double)

        ' With no props, the clear span is the full span less one support width. Example:
        ' member_span 3.0 and Support_Width 100 give 3.0 − 0.1 = 2.9.
        If deck_prop = 0 Then
            clearspan = member_span - Support_Width / 1000
        Else
            ' With props, the span splits into deck_prop + 1 equal bays, and each bay loses half a
            ' support width and half a prop width. Example: member_span 6, deck_prop 1, both
            ' widths 100 give 6/2 − 200/2/1000 = 2.9.
            clearspan = member_span / (deck_prop + 1) - (Support_Width + prop_Width) / 2 / 1000
        End If

        ' The deck type comes from the module-level typeofdeck, not from an argument. The
        ' effective span is the smaller of the bay length and the clear span plus a bearing
        ' allowance. Continuing the example with Deck_h 60: min(3, 2.9 + 0.06) = 2.96.
        If typeofdeck = typeofdeck_index.Deep_Deck Then
            Leff_C = Math.Min(member_span / (deck_prop + 1), clearspan + Deck_bearingW / 1000)
        Else
            Leff_C = Math.Min(member_span / (deck_prop + 1), clearspan + Deck_h / 1000)

        End If
        ' The analysed span count is bays times span_type, so one prop with span_type 2 gives 4.
        nospans = (deck_prop + 1) * span_type
    End Sub

    ''' <summary>
    ''' Effective span and clear span of the slab
    ''' </summary>
    ''' <param name="beam_span">Beam span</param>
    ''' <param name="Support_width">The support width</param>
    ''' <remarks></remarks>
    Public Sub calcNSLeff(ByVal beam_span As Single, ByVal Support_width As Single, ByVal deck_type As typeofdeck_index, _
                                                 ByVal deck_bearing As Single, ByVal slab_h As Single, ByVal deck_yp As Single, ByRef Leff_N As Single, ByRef clear_span As Single)

        ' The normal-stage clear span always uses the whole beam span, with no prop split.
        ' Example: beam_span 4 and Support_width 100 give 3.9.
        clear_span = beam_span - Support_width / 1000

        ' Unlike calcCSLeff, the deck type here comes from the deck_type argument.
        If deck_type = typeofdeck_index.Deep_Deck Then
            Leff_N = Math.Min(beam_span, clear_span + deck_bearing / 1000)
        Else
            ' Other deck types add slab depth less deck_yp. Example: slab_h 130 and deck_yp 30
            ' give min(4, 3.9 + 0.13 − 0.03) = 4.0.
            Leff_N = Math.Min(beam_span, clear_span + slab_h / 1000 - deck_yp / 1000)
        End If
    End Sub

    ''' <summary>
    ''' Runs the IEM solver for two spans twice, first with ULS loads and then with SLS loads, and
    ''' reads its results from fixed array indices. The ULS hogging moment, sagging moment, shears
    ''' and end reaction go to RedistributeBM, which fills ManW, VaW, RaW, VaMW and pd. The SLS run
    ''' fills only ManSLS and VaSLS.
    ''' </summary>
    Public Sub IEM_double_span(ByVal SPAN1 As Double, ByVal SPAN2 As Double, ByVal span1loadULS As Double, _
                               ByVal span2loadULS As Double, ByVal patchloadULS As Double, ByVal span1loadSLS As Double, _
                               ByVal span2loadSLS As Double, ByVal patchloadSLS As Double, _
                               ByVal patchloadstart As Double, ByVal patchloadend As Double, ByVal loc_pdlim As Single, _
                               ByRef pd As Single, ByVal EIhog_k As Double, ByVal EIhog_m As Double, ByVal EIhog_noshear As Double, _
                               ByVal EIsag As Double, ByVal FvRd As Double, ByVal deck_prop As Integer, ByVal leff As Double, _
                               ByVal Mr As Double, ByRef Map As Double, ByRef Man As Double, ByRef VaM As Double, _
                               ByRef Va As Double, ByRef Ra As Double, ByRef xmPindx As Integer, _
                               ByRef xmP As Double, ByRef ManW As Double, ByRef VaW As Double, ByRef RaW As Double, _
                               ByRef VaMW As Double, ByRef ManSLS As Double, ByRef VaSLS As Double)

        Dim Xind() As Double = Nothing
        Dim obj_iem As pelnoRo.lorvaraEurocodeSupportCalcs.lorvara_IEM_method
        Dim SBMsag() As Double
        Dim Vi_1() As Double = Nothing
        SBMsag = Nothing
        ' A new solver object is made on each call, so stiffness values set on it do not carry
        ' over between load cases.
        obj_iem = New pelnoRo.lorvaraEurocodeSupportCalcs.lorvara_IEM_method
        Dim localutils As New pelnoRo.lorvaraEurocodeSupportCalcs.lorvara_cls_utils

        ' The stiffness and shear-resistance properties have to be set before main runs the
        ' analysis.
        obj_iem.EIhog_k = EIhog_k
        obj_iem.EIhog_m = EIhog_m
        obj_iem.EIhog_noshear = EIhog_noshear
        obj_iem.EIsag = EIsag
        obj_iem.FvRd = FvRd

        ' The two real spans go into the second and third span slots, with zero-length spans
        ' either side. The first real span therefore starts at index 501, and the interior support
        ' falls between 1000 and 1001. Xind, Vi_1 and SBMsag are filled by reference, and the SLS
        ' call below overwrites them.
        obj_iem.main(0, SPAN1, SPAN2, 0, span1loadULS, span2loadULS, patchloadULS, patchloadstart, patchloadend, Xind, Vi_1, SBMsag)

        'env design force at section 2 i.e. Map
        Map = localutils.get_minimum_of_array(SBMsag, 501, 1000)

        'sag moment
        Man = SBMsag(1001)
        ' Indices 1000 and 1001 lie either side of the interior support. VaM keeps the larger
        ' shear magnitude and Va adds both. Example: −12 and 9 give VaM 12 and Va 21.
        VaM = Math.Max(Math.Abs(Vi_1(1000)), Math.Abs(Vi_1(1001)))
        Va = Math.Abs(Vi_1(1000)) + Math.Abs(Vi_1(1001))
        ' The end reaction is the magnitude of the shear at the first point of the real span.
        Ra = Math.Abs(Vi_1(501))

        ' Array.IndexOf returns the first element exactly equal to Map, or −1 if no element is
        ' equal. With duplicate values, the earliest index is used.
        xmPindx = Array.IndexOf(SBMsag, Map)
        ' The solver turns the index back into a position along the beam.
        xmP = obj_iem.get_coordinate_at_indx_position(xmPindx)

        'get redistribution due to concrete cracking
        RedistributeBM(deck_prop, loc_pdlim, leff, Mr, Math.Abs(Map), Math.Abs(Man), Math.Abs(Va), Ra, VaM, ManW, VaW, pd, RaW, VaMW)

        'SLS
        obj_iem.main(0, SPAN1, SPAN2, 0, span1loadSLS, span2loadSLS, patchloadSLS, patchloadstart, patchloadend, Xind, Vi_1, SBMsag)

        ' These reads must follow the second main call, and every ULS value must be read before
        ' that call, because both calls write into the same arrays.
        ManSLS = SBMsag(1001)
        VaSLS = Math.Abs(Vi_1(1000)) + Math.Abs(Vi_1(1001))


    End Sub

    ''' <summary>
    ''' IEM for 3 spans
    ''' </summary>
    Public Sub IEM_triple_span(ByVal SPAN1 As Double, ByVal SPAN2 As Double, ByVal SPAN3 As Double, ByVal span1loadULS As Double, _
                           ByVal span2loadULS As Double, ByVal span3loadULS As Double, ByVal patchloadULS As Double, ByVal span1loadSLS As Double, _
                           ByVal span2loadSLS As Double, ByVal span3loadSLS As Double, ByVal patchloadSLS As Double, _
                           ByVal patchloadstart As Double, ByVal patchloadend As Double, ByVal loc_pdlim As Single, ByRef pd As Single, _
                           ByVal EIhog_k As Double, ByVal EIhog_m As Double, ByVal EIhog_noshear As Double, _
                           ByVal EIsag As Double, ByVal FvRd As Double, ByVal deck_prop As Integer, ByVal leff As Double, _
                           ByVal Mr As Double, ByRef Map As Double, ByRef Man As Double, ByRef VaM As Double, _
                           ByRef Va As Double, ByRef Ra As Double, ByRef xmPindx As Integer, ByRef xmP As Double, ByRef ManW As Double, _
                           ByRef VaW As Double, ByRef RaW As Double, ByRef VaMW As Double, ByRef ManSLS As Double, ByRef VaSLS As Double)

        ' Follows the same sequence as IEM_double_span, with all three span slots holding real
        ' spans. The ULS results feed RedistributeBM before the SLS run overwrites the arrays.
        Dim Xind() As Double = Nothing
        Dim obj_iem As pelnoRo.lorvaraEurocodeSupportCalcs.lorvara_IEM_method
        Dim SBMsag() As Double, Vi_1() As Double = Nothing

        SBMsag = Nothing
        obj_iem = New pelnoRo.lorvaraEurocodeSupportCalcs.lorvara_IEM_method
        Dim localutils As New pelnoRo.lorvaraEurocodeSupportCalcs.lorvara_cls_utils

        obj_iem.EIhog_k = EIhog_k
        obj_iem.EIhog_m = EIhog_m
        obj_iem.EIhog_noshear = EIhog_noshear
        obj_iem.EIsag = EIsag
        obj_iem.FvRd = FvRd

        ' Here the first span starts at index 0, so its interior support sits at 501 and the
        ' sagging search covers 0–501. The end shear at index 1 is negative, so Ra takes its
        ' magnitude, as in the two-span routine.
        obj_iem.main(SPAN1, SPAN2, SPAN3, span1loadULS, span2loadULS, span3loadULS, patchloadULS, patchloadstart, patchloadend, Xind, Vi_1, SBMsag)


        'Map
        Map = localutils.get_minimum_of_array(SBMsag, 0, 501)

        'sag moment
        Man = SBMsag(501)
        ' The interior support lies between indices 500 and 501. Va sums the shear magnitudes on
        ' both sides and VaM keeps the larger.
        VaM = Math.Max(Math.Abs(Vi_1(500)), Math.Abs(Vi_1(501)))
        Va = Math.Abs(Vi_1(500)) + Math.Abs(Vi_1(501))
        Ra = Math.Abs(Vi_1(1))

        ' Finds the position of the hogging value by exact equality, as in the two-span routine.
        xmPindx = Array.IndexOf(SBMsag, Map)
        xmP = obj_iem.get_coordinate_at_indx_position(xmPindx)

        ' Redistribution receives magnitudes, so the solver's sign convention for moment and shear
        ' does not reach it.
        RedistributeBM(deck_prop, loc_pdlim, leff, Mr, Math.Abs(Map), Math.Abs(Man), Math.Abs(Va), Ra, VaM, ManW, VaW, pd, RaW, VaMW)

        'SLS
        obj_iem.main(SPAN1, SPAN2, SPAN3, span1loadSLS, span2loadSLS, span3loadSLS, patchloadSLS, patchloadstart, patchloadend, Xind, Vi_1, SBMsag)

        ManSLS = SBMsag(501)
        VaSLS = Math.Abs(Vi_1(500)) + Math.Abs(Vi_1(501))

    End Sub


    ''' <summary>
    ''' Construction stage forces and deflection of the deck, including ponding and five patch load positions (IEM for two or more spans).
    ''' </summary>
    Public Sub calcCSForces2(ByVal SPAN_1 As Double, ByVal SPAN_2 As Double, ByVal SPAN_3 As Double, _
                             ByVal leff As Double, ByVal EIsag As Double, _
                           ByVal EIhog_noshear As Double, ByVal FvRd As Double, ByVal rho_concrete As Double, _
                           ByVal Mr As Double, ByVal EIhog_k As Double, ByVal EIhog_m As Double, _
                           ByVal gamma_G As Double, ByVal gamma_Q As Double, ByVal Gk1a_sup As Double, ByVal Qk1a As Double, ByVal Qk1b As Double, ByVal Qk1c As Double, _
                           ByVal nospans As Integer, ByVal deck_prop As Integer, ByVal deck_em As Double, ByVal deck_ix As Double, _
                           ByRef Map As Double, ByRef RLP As Double, ByRef xmP As Double, ByRef ManW As Double, ByRef Mapn As Double, ByRef RLM As Double, ByRef VaW As Double, ByRef VaMW As Double, ByRef VaWMaxReac As Double, ByRef ManWMaxReac As Double, ByRef VaMWMaxReac As Double, _
                           ByRef VaMMaxOverallShear As Double, ByRef VAMWMaxIntermShear As Double, ByRef ManWMaxIntermShear As Double, ByRef ManSLS As Double, ByRef VaSLSMaxHog As Double, _
                           ByRef VaSLS As Double, ByRef ManSLSMaxReac As Double, ByRef RcUP As Double, ByRef defC_excl As Double, ByRef defC As Double, _
                           ByRef load_concrete_incl_ponding As Double, ByRef load_ponding_component As Double, ByRef FAIL As Boolean, ByRef fail_reason As String, ByRef isPondingApplied As Boolean, ByRef pd_max As Double)

        ' Results for each of the five patch-load cases. Suffix n holds case n, for the envelope
        ' at the end.
        Dim Map_ss1 As Double, Map_ss2 As Double
        Dim pd As Single
        Dim RLP_ss1 As Double, RLP_ss2 As Double, defC_ss As Double

        Dim Map_1 As Double, Man_1 As Double, VaM_1 As Double, Va_1 As Double, Ra_1 As Double, xmPindx_1 As Double, xmP_1 As Double
        Dim ManW_1 As Double, VaW_1 As Double, RaW_1 As Double, VaMW_1 As Double, ManSLS_1 As Double, VaSLS_1 As Double
        Dim Map_2 As Double, Man_2 As Double, VaM_2 As Double, Va_2 As Double, Ra_2 As Double, xmPindx_2 As Double, xmP_2 As Double
        Dim ManW_2 As Double, VaW_2 As Double, RaW_2 As Double, VaMW_2 As Double, ManSLS_2 As Double, VaSLS_2 As Double
        Dim Map_3 As Double, Man_3 As Double, VaM_3 As Double, Va_3 As Double, Ra_3 As Double, xmPindx_3 As Double, xmP_3 As Double
        Dim ManW_3 As Double, VaW_3 As Double, RaW_3 As Double, VaMW_3 As Double, ManSLS_3 As Double, VaSLS_3 As Double
        Dim Map_4 As Double, Man_4 As Double, VaM_4 As Double, Va_4 As Double, Ra_4 As Double, xmPindx_4 As Double, xmP_4 As Double
        Dim ManW_4 As Double, VaW_4 As Double, RaW_4 As Double, VaMW_4 As Double, ManSLS_4 As Double, VaSLS_4 As Double
        Dim Map_5 As Double, Man_5 As Double, VaM_5 As Double, Va_5 As Double, Ra_5 As Double, xmPindx_5 As Double, xmP_5 As Double
        Dim ManW_5 As Double, VaW_5 As Double, RaW_5 As Double, VaMW_5 As Double, ManSLS_5 As Double, VaSLS_5 As Double

        ' Reset here so that the caller sees True only when the ponding branch runs in this call.
        isPondingApplied = False

        ' The third span always equals the first, and with three or more spans the second does
        ' too, so the three-span model has equal spans. Only the two-span model keeps its own
        ' SPAN_2 and can be unequal.
        SPAN_3 = SPAN_1
        If nospans >= 3 Then SPAN_2 = SPAN_1

        ' Before analysis, moments, loads and shear resistance are multiplied by 1000, and the
        ' sagging and shear-free hogging stiffnesses are divided by 10^6. The results are divided
        ' by 1000 at the end to return to the input scale.
        Mr = Mr * 1000
        EIsag = EIsag / 1000000
        EIhog_noshear = EIhog_noshear / (1000000)
        Gk1a_sup = Gk1a_sup * 1000
        Qk1a = Qk1a * 1000
        Qk1b = Qk1b * 1000
        Qk1c = Qk1c * 1000

        FvRd = FvRd * 1000

        Dim pdlevel As Boolean, pdlevel1 As Boolean
        Dim Xind() As Double
        Dim calc_unequal As Boolean
        Dim iem_f2_object As New pelnoRo.lorvaraEurocodeSupportCalcs.lorvara_IEM_method
        Dim pdlim As Single
        Dim SBMsag() As Double
        Dim patchloadend As Double, patchloadstart As Double, patchloadSLS As Double, patchloadULS As Double
        Dim Vi_1() As Double
        Dim sbe_object As New pelnoRo.lorvaraEurocodeSupportCalcs.lorvara_cls_SimpleBeamEquations
        Dim span1loadSLS As Double, span1loadULS As Double, span2loadSLS As Double, span2loadULS As Double, span3loadSLS As Double, span3loadULS As Double
        Dim cutils As New pelnoRo.lorvaraEurocodeSupportCalcs.lorvara_cls_utils

        span1loadULS = 0
        span2loadULS = 0
        span3loadULS = 0
        patchloadULS = 0
        span1loadSLS = 0
        span2loadSLS = 0
        span3loadSLS = 0
        patchloadSLS = 0
        patchloadstart = 0
        patchloadend = 0

        'deflection (SLS)
        Xind = Nothing
        Vi_1 = Nothing
        SBMsag = Nothing
        ' pdlim is passed as the limit to every IEM call and on into the redistribution.
        pdlim = 100

        ' Two-span layouts whose spans differ by more than 0.01 get the end-uplift check at the
        ' end. Spans within that tolerance count as equal.
        If nospans = 2 And Math.Abs(SPAN_1 - SPAN_2) > 0.01 Then
            calc_unequal = True
        Else
            calc_unequal = False
        End If

        '-------------------------
        ' nospans = 1  single span
        ' nospans = 2  2-span
        ' otherwise    3-span
        '--------------------------
        Select Case nospans
            ' First pass: deflection of the wet deck under unfactored load, used only to decide
            ' whether ponding must be added.
            Case 1

                ' Both load factors are 1, so defC comes from characteristic loads. The modulus is
                ' multiplied by 1000^3 and the second moment divided by 1000^4 to match the scaled
                ' loads.
                sbe_object.calcForces_comdek_unpropped_simply_supported_span(leff, nospans, deck_em * 1000 ^ 3, deck_ix / 1000 ^ 4, _
                                                                                1, 1, Gk1a_sup, Qk1a, Qk1b, Qk1c, Map_ss1, Map_ss2, RLP_ss1, RLP_ss2, defC)

                ' defC is multiplied by 1000 so it can be compared with Slab.h and the limits
                ' below.
                defC = defC * 1000

            Case 2

                iem_f2_object.EIhog_k = EIhog_k
                iem_f2_object.EIhog_m = EIhog_m

                iem_f2_object.EIhog_noshear = EIhog_noshear
                iem_f2_object.EIsag = EIsag
                iem_f2_object.FvRd = FvRd

                ' Only the permanent load and Qk1c act, spread uniformly over both spans. The
                ' patch values are still zero.
                span1loadSLS = Gk1a_sup + Qk1c

                ' Zero outer span slots give a two-span model, as in IEM_double_span.
                iem_f2_object.main(0, SPAN_1, SPAN_2, 0.0#, span1loadSLS, span1loadSLS, patchloadSLS, patchloadstart, patchloadend, Xind, Vi_1, SBMsag)

                ' The deflection is the magnitude of the minimum of Xind.
                defC = Math.Abs(cutils.get_minimum_of_array(Xind))
                defC = defC * 1000

            Case Else

                iem_f2_object.EIhog_k = EIhog_k
                iem_f2_object.EIhog_m = EIhog_m

                iem_f2_object.EIhog_noshear = EIhog_noshear
                iem_f2_object.EIsag = EIsag
                iem_f2_object.FvRd = FvRd

                span1loadSLS = Gk1a_sup + Qk1c
                ' Three equal spans all carry the same span1loadSLS.
                iem_f2_object.main(SPAN_1, SPAN_2, SPAN_3, span1loadSLS, span1loadSLS, span1loadSLS, patchloadSLS, patchloadstart, patchloadend, Xind, Vi_1, SBMsag)

                defC = Math.Abs(cutils.get_minimum_of_array(Xind))
                defC = defC * 1000

        End Select

        ' Keeps the deflection before ponding, because defC is overwritten if ponding is applied.
        defC_excl = defC

        'check ponding
        pdlevel = False

        ' First test: deflection under a tenth of the slab depth. Example: Slab.h 130 and defC 10
        ' give 0.077, so pdlevel is True.
        If (defC / (Slab.h)) < 0.1 Then
            pdlevel = True
        Else
            pdlevel = False
        End If

        pdlevel1 = False

        ' Second test: deflection below the smaller of leff·1000/cdLnP and cdLAnP, both read from
        ' lLoad.
        If defC < Math.Min(leff * 1000 / lLoad.cdLnP, lLoad.cdLAnP) Then
            pdlevel1 = True
        Else
            pdlevel1 = False
        End If

        ' The condition reduces to Not (pdlevel And pdlevel1), so ponding is added unless both
        ' tests pass. Example: pdlevel True with pdlevel1 False adds ponding.
        If pdlevel = False Or (pdlevel = True And pdlevel1 = False) Then

            ' Qk1c = ponding load
            calcLoads_ponding(rho_concrete, defC, Qk1c / 1000, load_concrete_incl_ponding, load_ponding_component)
            ' Qk1c goes in at input scale and the returned load is scaled back up by 1000. Every
            ' force case below then uses this ponding-inclusive load.
            Qk1c = load_concrete_incl_ponding * 1000

            ' Tells the caller that load_concrete_incl_ponding and load_ponding_component were
            ' filled in this call.
            isPondingApplied = True

            Select Case nospans
                Case 1
                    ' Recomputes the single-span deflection with the ponding-inclusive Qk1c.
                    sbe_object.calcForces_comdek_unpropped_simply_supported_span(leff, nospans, deck_em * 1000 ^ 3, deck_ix / 1000 ^ 4, _
                                                                                    1, 1, Gk1a_sup, Qk1a, Qk1b, Qk1c, Map_ss1, Map_ss2, RLP_ss1, RLP_ss2, defC)

                    defC = defC * 1000

                Case 2
                    Dim wet_load As Double = Gk1a_sup + Qk1c
                    ' patchloadULS, patchloadstart and patchloadend are still zero here, so this
                    ' is a uniform load on both spans.
                    iem_f2_object.main(0, SPAN_1, SPAN_2, 0.0#, wet_load, wet_load, patchloadULS, patchloadstart, patchloadend, Xind, Vi_1, SBMsag)

                    defC = Math.Abs(cutils.get_minimum_of_array(Xind))
                    defC = defC * 1000

                Case Else
                    Dim wet_load_3 As Double = Gk1a_sup + Qk1c
                    iem_f2_object.main(SPAN_1, SPAN_2, SPAN_3, wet_load_3, wet_load_3, wet_load_3, patchloadULS, patchloadstart, patchloadend, Xind, Vi_1, SBMsag)

                    defC = Math.Abs(cutils.get_minimum_of_array(Xind))
                    defC = defC * 1000

            End Select
        End If
        'end ponding

        '-------------------------------------------------------------
        'NOW CALC FORCE
        If nospans = 1 Then

            ' Single-span ULS forces apply gamma_G and gamma_Q directly. The two returned moments
            ' and the two reactions are each enveloped with Math.Max.
            sbe_object.calcForces_comdek_unpropped_simply_supported_span(leff, nospans, deck_em * 1000 ^ 3, deck_ix / 1000 ^ 4, gamma_G, gamma_Q, Gk1a_sup, _
                                                                            Qk1a, Qk1b, Qk1c, Map_ss1, Map_ss2, RLP_ss1, RLP_ss2, defC_ss)

            Map = Math.Max(Map_ss1, Map_ss2) / 1000
            RLP = Math.Max(RLP_ss1, RLP_ss2) / 1000

        ElseIf nospans >= 2 Then

            ' One slot per patch case, because pd is overwritten on every IEM call.
            Dim pmax(4) As Double

            'load case 1 - 3m patch load at mid-span of span 1
            span1loadULS = gamma_G * Gk1a_sup + gamma_Q * (Qk1b + Qk1c)
            ' Span 1 carries factored permanent load plus Qk1b and Qk1c, while the other spans
            ' carry factored permanent load only. The factored patch Qk1a is added on top.
            span2loadULS = gamma_G * Gk1a_sup
            span3loadULS = gamma_G * Gk1a_sup
            patchloadULS = gamma_Q * Qk1a

            span1loadSLS = Gk1a_sup + Qk1b + Qk1c
            span2loadSLS = Gk1a_sup
            span3loadSLS = Gk1a_sup
            patchloadSLS = Qk1a

            ' A 3 m patch is centred on span 1 when the span exceeds 3; otherwise the patch covers
            ' the whole of span 1. Example: SPAN_1 5 gives 1.0 to 4.0.
            If SPAN_1 > 3 Then
                patchloadstart = SPAN_1 * 0.5 - 1.5
                patchloadend = SPAN_1 * 0.5 + 1.5
            Else
                patchloadstart = 0
                patchloadend = SPAN_1
            End If

            Dim idx_r As Integer

            ' A count of exactly two goes to IEM_double_span; any larger count goes to
            ' IEM_triple_span.
            If nospans = 2 Then
                IEM_double_span(SPAN_1, SPAN_2, span1loadULS, span2loadULS, patchloadULS, span1loadSLS, span2loadSLS, patchloadSLS, _
                                patchloadstart, patchloadend, pdlim, pd, EIhog_k, EIhog_m, EIhog_noshear, EIsag, FvRd, deck_prop, leff, Mr, _
                                Map_1, Man_1, VaM_1, Va_1, Ra_1, xmPindx_1, xmP_1, ManW_1, VaW_1, RaW_1, VaMW_1, ManSLS_1, VaSLS_1)
            Else
                IEM_triple_span(SPAN_1, SPAN_2, SPAN_3, span1loadULS, span2loadULS, span3loadULS, patchloadULS, span1loadSLS, span2loadSLS, span3loadSLS, patchloadSLS, _
                                patchloadstart, patchloadend, pdlim, pd, EIhog_k, EIhog_m, EIhog_noshear, EIsag, FvRd, deck_prop, leff, Mr, _
                                Map_1, Man_1, VaM_1, Va_1, Ra_1, xmPindx_1, xmP_1, ManW_1, VaW_1, RaW_1, VaMW_1, ManSLS_1, VaSLS_1)
            End If
            ' Stores this case's pd before the next call overwrites it.
            pmax(0) = pd

            'load case 2 - 3m patch load at the end of span 1
            span1loadULS = gamma_G * Gk1a_sup + gamma_Q * (Qk1b + Qk1c)
            ' Every case resets all of its loads, so each case stands on its own.
            span2loadULS = gamma_G * Gk1a_sup
            span3loadULS = gamma_G * Gk1a_sup
            patchloadULS = gamma_Q * Qk1a

            span1loadSLS = Gk1a_sup + Qk1b + Qk1c
            span2loadSLS = Gk1a_sup
            span3loadSLS = Gk1a_sup
            patchloadSLS = Qk1a

            ' The patch sits against the interior end of span 1. Example: SPAN_1 5 gives 2 to 5.
            If SPAN_1 > 3 Then
                patchloadstart = SPAN_1 - 3
                patchloadend = SPAN_1
            Else
                patchloadstart = 0
                patchloadend = SPAN_1
            End If

            If nospans = 2 Then
                IEM_double_span(SPAN_1, SPAN_2, span1loadULS, span2loadULS, patchloadULS, span1loadSLS, span2loadSLS, patchloadSLS, _
                                patchloadstart, patchloadend, pdlim, pd, EIhog_k, EIhog_m, EIhog_noshear, EIsag, FvRd, deck_prop, leff, Mr, _
                                Map_2, Man_2, VaM_2, Va_2, Ra_2, xmPindx_2, xmP_2, ManW_2, VaW_2, RaW_2, VaMW_2, ManSLS_2, VaSLS_2)
            Else
                IEM_triple_span(SPAN_1, SPAN_2, SPAN_3, span1loadULS, span2loadULS, span3loadULS, patchloadULS, span1loadSLS, span2loadSLS, span3loadSLS, patchloadSLS, _
                                patchloadstart, patchloadend, pdlim, pd, EIhog_k, EIhog_m, EIhog_noshear, EIsag, FvRd, deck_prop, leff, Mr, _
                                Map_2, Man_2, VaM_2, Va_2, Ra_2, xmPindx_2, xmP_2, ManW_2, VaW_2, RaW_2, VaMW_2, ManSLS_2, VaSLS_2)
            End If
            pmax(1) = pd

            'load case 3 - 3m patch load at the start of span 1
            span1loadULS = gamma_G * Gk1a_sup + gamma_Q * (Qk1b + Qk1c)
            span2loadULS = gamma_G * Gk1a_sup
            span3loadULS = gamma_G * Gk1a_sup
            patchloadULS = gamma_Q * Qk1a

            span1loadSLS = Gk1a_sup + Qk1b + Qk1c
            span2loadSLS = Gk1a_sup
            span3loadSLS = Gk1a_sup
            patchloadSLS = Qk1a

            ' The patch sits at the start of span 1. Example: SPAN_1 5 gives 0 to 3, and SPAN_1
            ' 2.5 gives 0 to 2.5.
            If SPAN_1 > 3 Then
                patchloadstart = 0
                patchloadend = 3
            Else
                patchloadstart = 0
                patchloadend = SPAN_1
            End If

            If nospans = 2 Then
                IEM_double_span(SPAN_1, SPAN_2, span1loadULS, span2loadULS, patchloadULS, span1loadSLS, span2loadSLS, patchloadSLS, _
                                patchloadstart, patchloadend, pdlim, pd, EIhog_k, EIhog_m, EIhog_noshear, EIsag, FvRd, deck_prop, leff, Mr, _
                                Map_3, Man_3, VaM_3, Va_3, Ra_3, xmPindx_3, xmP_3, ManW_3, VaW_3, RaW_3, VaMW_3, ManSLS_3, VaSLS_3)
            Else
                IEM_triple_span(SPAN_1, SPAN_2, SPAN_3, span1loadULS, span2loadULS, span3loadULS, patchloadULS, span1loadSLS, span2loadSLS, span3loadSLS, patchloadSLS, _
                                patchloadstart, patchloadend, pdlim, pd, EIhog_k, EIhog_m, EIhog_noshear, EIsag, FvRd, deck_prop, leff, Mr, _
                                Map_3, Man_3, VaM_3, Va_3, Ra_3, xmPindx_3, xmP_3, ManW_3, VaW_3, RaW_3, VaMW_3, ManSLS_3, VaSLS_3)
            End If
            pmax(2) = pd

            'load case 4 - spans 1 and 2 loaded, 3m patch load over the interior support
            span1loadULS = gamma_G * Gk1a_sup + gamma_Q * (Qk1b + Qk1c)
            ' From this case on, span 2 also carries the factored construction loads.
            span2loadULS = gamma_G * Gk1a_sup + gamma_Q * (Qk1b + Qk1c)
            span3loadULS = gamma_G * Gk1a_sup
            patchloadULS = gamma_Q * Qk1a

            span1loadSLS = Gk1a_sup + Qk1b + Qk1c
            span2loadSLS = Gk1a_sup + Qk1b + Qk1c
            span3loadSLS = Gk1a_sup
            patchloadSLS = Qk1a

            ' The 3 m patch straddles the interior support at SPAN_1 and is cut short by any span
            ' under 1.5. Example: SPAN_1 3 and SPAN_2 1.2 take the third branch, giving 1.5 to
            ' 4.2. A span of exactly 1.5 matches the first branch that fits.
            If SPAN_1 >= 1.5 And SPAN_2 >= 1.5 Then
                patchloadstart = SPAN_1 - 1.5
                patchloadend = SPAN_1 + 1.5
            ElseIf SPAN_1 <= 1.5 And SPAN_2 >= 1.5 Then
                patchloadstart = 0
                patchloadend = SPAN_1 + 1.5
            ElseIf SPAN_1 >= 1.5 And SPAN_2 <= 1.5 Then
                patchloadstart = SPAN_1 - 1.5
                patchloadend = SPAN_1 + SPAN_2
            ElseIf SPAN_1 < 1.5 And SPAN_2 < 1.5 Then
                patchloadstart = 0
                patchloadend = SPAN_1 + SPAN_2
            End If

            If nospans = 2 Then
                IEM_double_span(SPAN_1, SPAN_2, span1loadULS, span2loadULS, patchloadULS, span1loadSLS, span2loadSLS, patchloadSLS, _
                                patchloadstart, patchloadend, pdlim, pd, EIhog_k, EIhog_m, EIhog_noshear, EIsag, FvRd, deck_prop, leff, Mr, _
                                Map_4, Man_4, VaM_4, Va_4, Ra_4, xmPindx_4, xmP_4, ManW_4, VaW_4, RaW_4, VaMW_4, ManSLS_4, VaSLS_4)
            Else
                IEM_triple_span(SPAN_1, SPAN_2, SPAN_3, span1loadULS, span2loadULS, span3loadULS, patchloadULS, span1loadSLS, span2loadSLS, span3loadSLS, patchloadSLS, _
                                patchloadstart, patchloadend, pdlim, pd, EIhog_k, EIhog_m, EIhog_noshear, EIsag, FvRd, deck_prop, leff, Mr, _
                                Map_4, Man_4, VaM_4, Va_4, Ra_4, xmPindx_4, xmP_4, ManW_4, VaW_4, RaW_4, VaMW_4, ManSLS_4, VaSLS_4)
            End If
            pmax(3) = pd

            'load case 5 - spans 1 and 2 loaded, 3m patch load at mid-span of span 1
            span1loadULS = gamma_G * Gk1a_sup + gamma_Q * (Qk1b + Qk1c)
            ' Both spans stay loaded and the patch moves back to midspan of span 1, with the same
            ' 3 m rule as case 1.
            span2loadULS = gamma_G * Gk1a_sup + gamma_Q * (Qk1b + Qk1c)
            span3loadULS = gamma_G * Gk1a_sup
            patchloadULS = gamma_Q * Qk1a

            span1loadSLS = Gk1a_sup + Qk1b + Qk1c
            span2loadSLS = Gk1a_sup + Qk1b + Qk1c
            span3loadSLS = Gk1a_sup
            patchloadSLS = Qk1a

            If SPAN_1 > 3 Then
                patchloadstart = SPAN_1 * 0.5 - 1.5
                patchloadend = SPAN_1 * 0.5 + 1.5
            Else
                patchloadstart = 0
                patchloadend = SPAN_1
            End If

            If nospans = 2 Then
                IEM_double_span(SPAN_1, SPAN_2, span1loadULS, span2loadULS, patchloadULS, span1loadSLS, span2loadSLS, patchloadSLS, _
                                patchloadstart, patchloadend, pdlim, pd, EIhog_k, EIhog_m, EIhog_noshear, EIsag, FvRd, deck_prop, leff, Mr, _
                                Map_5, Man_5, VaM_5, Va_5, Ra_5, xmPindx_5, xmP_5, ManW_5, VaW_5, RaW_5, VaMW_5, ManSLS_5, VaSLS_5)
            Else
                IEM_triple_span(SPAN_1, SPAN_2, SPAN_3, span1loadULS, span2loadULS, span3loadULS, patchloadULS, span1loadSLS, span2loadSLS, span3loadSLS, patchloadSLS, _
                                patchloadstart, patchloadend, pdlim, pd, EIhog_k, EIhog_m, EIhog_noshear, EIsag, FvRd, deck_prop, leff, Mr, _
                                Map_5, Man_5, VaM_5, Va_5, Ra_5, xmPindx_5, xmP_5, ManW_5, VaW_5, RaW_5, VaMW_5, ManSLS_5, VaSLS_5)
            End If
            pmax(4) = pd

            ' Array.Sort orders ascending, so index 4 holds the largest pd of the five cases.
            Array.Sort(pmax)
            pd_max = pmax(4)

            ' Picks the governing values across the five cases and writes them straight into this
            ' routine's ByRef outputs.
            IEM_evaluate_envelope_forces(Map_1, Man_1, ManW_1, Va_1, VaM_1, VaW_1, Ra_1, xmP_1, RaW_1, VaMW_1, ManSLS_1, VaSLS_1, _
                                         Map_2, Man_2, ManW_2, Va_2, VaM_2, VaW_2, Ra_2, xmP_2, RaW_2, VaMW_2, ManSLS_2, VaSLS_2, _
                                         Map_3, Man_3, ManW_3, Va_3, VaM_3, VaW_3, Ra_3, xmP_3, RaW_3, VaMW_3, ManSLS_3, VaSLS_3, _
                                         Map_4, Man_4, ManW_4, Va_4, VaM_4, VaW_4, Ra_4, xmP_4, RaW_4, VaMW_4, ManSLS_4, VaSLS_4, _
                                         Map_5, Man_5, ManW_5, Va_5, VaM_5, VaW_5, Ra_5, xmP_5, RaW_5, VaMW_5, ManSLS_5, VaSLS_5, _
                                         Map, RLP, xmP, ManW, Mapn, RLM, VaW, VaMW, VaWMaxReac, ManWMaxReac, VaMWMaxReac, _
                                         VaMMaxOverallShear, VAMWMaxIntermShear, ManWMaxIntermShear, ManSLS, VaSLSMaxHog, VaSLS, ManSLSMaxReac)

            ' Each enveloped result becomes a positive magnitude and is scaled back to input
            ' scale.
            Map = Math.Abs(Map) / 1000
            RLP = Math.Abs(RLP) / 1000
            ManW = Math.Abs(ManW) / 1000
            Mapn = Math.Abs(Mapn) / 1000
            RLM = Math.Abs(RLM) / 1000
            VaW = Math.Abs(VaW) / 1000
            VaMW = Math.Abs(VaMW) / 1000
            VaWMaxReac = Math.Abs(VaWMaxReac) / 1000
            ManWMaxReac = Math.Abs(ManWMaxReac) / 1000
            VaMWMaxReac = Math.Abs(VaMWMaxReac) / 1000
            VaMMaxOverallShear = Math.Abs(VaMMaxOverallShear) / 1000
            VAMWMaxIntermShear = Math.Abs(VAMWMaxIntermShear) / 1000
            ManWMaxIntermShear = Math.Abs(ManWMaxIntermShear) / 1000
            ManSLS = Math.Abs(ManSLS) / 1000
            VaSLSMaxHog = Math.Abs(VaSLSMaxHog) / 1000
            VaSLS = Math.Abs(VaSLS) / 1000
            ManSLSMaxReac = Math.Abs(ManSLSMaxReac) / 1000
            ' chkBM reads the unredistributed hogging moment of the governing case for unequal spans.
            Dim man_case As Integer
            ' Writes the unredistributed governing hogging moment straight into the shared CS
            ' record.
            CS.Man = Math.Abs(cutils.MAX5(man_case, Man_1, Man_2, Man_3, Man_4, Man_5)) / 1000

            'unequal spans - uplift at the end support
            If calc_unequal Then
                ' Span 1 carries the full factored load with a midspan patch, while span 2 carries
                ' Gk1a_sup with no factor.
                span1loadULS = gamma_G * Gk1a_sup + gamma_Q * (Qk1b + Qk1c)
                span2loadULS = Gk1a_sup
                patchloadULS = gamma_Q * Qk1a
                patchloadstart = SPAN_1 * 0.5 - 1.5
                patchloadend = SPAN_1 * 0.5 + 1.5

                ' Zero outer slots give a two-span model. The arrays are overwritten, so the case
                ' results above must already be stored.
                iem_f2_object.main(0, SPAN_1, SPAN_2, 0, span1loadULS, span2loadULS, patchloadULS, patchloadstart, patchloadend, Xind, Vi_1, SBMsag)

                ' Reads the second-last shear entry. A negative value is kept as uplift; a
                ' positive one becomes zero.
                idx_r = Vi_1.Length - 2
                If Vi_1(idx_r) < 0 Then
                    RcUP = Vi_1(idx_r)
                Else
                    RcUP = 0
                End If
                ' RcUP is set only when calc_unequal is True; otherwise it keeps the value the
                ' caller passed in.
                RcUP = RcUP / 1000
            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds the envelope over five load cases. Each governing result comes from MIN5 or MAX5,
    ''' which also return the case number in m_index, and the companion values are copied from that
    ''' same case. Every call overwrites m_index, so each Select Case reads the case found by the
    ''' call just before it. Moving a call away from its Select Case links the wrong values.
    ''' </summary>
    Public Sub IEM_evaluate_envelope_forces(ByVal Map1 As Double, ByVal Man1 As Double, ByVal ManW1 As Double, ByVal Va1 As Double, ByVal VaM1 As Double, ByVal VaW1 As Double, _
                                            ByVal Ra1 As Double, ByVal xmP1 As Double, ByVal RaW1 As Double, ByVal VaMW1 As Double, ByVal ManSLS1 As Double, ByVal VaSLS1 As Double, _
                                            ByVal Map2 As Double, ByVal Man2 As Double, ByVal ManW2 As Double, ByVal Va2 As Double, ByVal VaM2 As Double, ByVal VaW2 As Double, _
                                            ByVal Ra2 As Double, ByVal xmP2 As Double, ByVal RaW2 As Double, ByVal VaMW2 As Double, ByVal ManSLS2 As Double, ByVal VaSLS2 As Double, _
                                            ByVal Map3 As Double, ByVal Man3 As Double, ByVal ManW3 As Double, ByVal Va3 As Double, ByVal VaM3 As Double, ByVal VaW3 As Double, _
                                            ByVal Ra3 As Double, ByVal xmP3 As Double, ByVal RaW3 As Double, ByVal VaMW3 As Double, ByVal ManSLS3 As Double, ByVal VaSLS3 As Double, _
                                            ByVal Map4 As Double, ByVal Man4 As Double, ByVal ManW4 As Double, ByVal Va4 As Double, ByVal VaM4 As Double, ByVal VaW4 As Double, _
                                            ByVal Ra4 As Double, ByVal xmP4 As Double, ByVal RaW4 As Double, ByVal VaMW4 As Double, ByVal ManSLS4 As Double, ByVal VaSLS4 As Double, _
                                            ByVal Map5 As Double, ByVal Man5 As Double, ByVal ManW5 As Double, ByVal Va5 As Double, ByVal VaM5 As Double, ByVal VaW5 As Double, _
                                            ByVal Ra5 As Double, ByVal xmP5 As Double, ByVal RaW5 As Double, ByVal VaMW5 As Double, ByVal ManSLS5 As Double, ByVal VaSLS5 As Double, _
                                            ByRef Map As Double, ByRef RLP As Double, ByRef xmP As Double, ByRef ManW As Double, ByRef Mapn As Double, ByRef RLM As Double, ByRef VaW As Double, ByRef VaMW As Double, ByRef VaWMaxReac As Double, ByRef ManWMaxReac As Double, ByRef VaMWMaxReac As Double, _
                                            ByRef VaMMaxOverallShear As Double, ByRef VAMWMaxIntermShear As Double, ByRef ManWMaxIntermShear As Double, ByRef ManSLS As Double, ByRef VaSLSMaxHog As Double, _
                                            ByRef VaSLS As Double, ByRef ManSLSMaxReac As Double)

        Dim m_index As Integer
        Dim localutils As New pelnoRo.lorvaraEurocodeSupportCalcs.lorvara_cls_utils

        ' The hogging envelope is the minimum of the five Map values, matching the minimum search
        ' in the IEM routines. RLP and xmP come from the same case.
        Map = localutils.MIN5(m_index, Map1, Map2, Map3, Map4, Map5)

        ' If m_index is outside 1 to 5, no case matches and the outputs keep their values on
        ' entry.
        Select Case m_index

            Case 1
                RLP = Ra1
                xmP = xmP1

            Case 2
                RLP = Ra2
                xmP = xmP2

            Case 3
                RLP = Ra3
                xmP = xmP3

            Case 4
                RLP = Ra4
                xmP = xmP4

            Case 5
                RLP = Ra5
                xmP = xmP5

        End Select

        ' Governing redistributed moment. Example: ManW values 10, 14, 12, 9, 13 put m_index at 2,
        ' so Mapn, RLM, VaW and VaMW come from case 2.
        ManW = localutils.MAX5(m_index, ManW1, ManW2, ManW3, ManW4, ManW5)

        Select Case m_index

            Case 1
                Mapn = Map1
                RLM = RaW1
                VaW = VaW1
                VaMW = VaMW1

            Case 2
                Mapn = Map2
                RLM = RaW2
                VaW = VaW2
                VaMW = VaMW2

            Case 3
                Mapn = Map3
                RLM = RaW3
                VaW = VaW3
                VaMW = VaMW3

            Case 4
                Mapn = Map4
                RLM = RaW4
                VaW = VaW4
                VaMW = VaMW4

            Case 5
                Mapn = Map5
                RLM = RaW5
                VaW = VaW5
                VaMW = VaMW5


        End Select

        ' Largest redistributed reaction shear, paired with the moment and interior shear of the
        ' same case.
        VaWMaxReac = localutils.MAX5(m_index, VaW1, VaW2, VaW3, VaW4, VaW5)

        Select Case m_index

            Case 1

                ManWMaxReac = ManW1
                VaMWMaxReac = VaMW1

            Case 2

                ManWMaxReac = ManW2
                VaMWMaxReac = VaMW2

            Case 3
                ManWMaxReac = ManW3
                VaMWMaxReac = VaMW3

            Case 4

                ManWMaxReac = ManW4
                VaMWMaxReac = VaMW4

            Case 5

                ManWMaxReac = ManW5
                VaMWMaxReac = VaMW5

        End Select

        ' Overall shear is the larger of the biggest VaM and the biggest end-reaction magnitude.
        ' The second MAX5 call also overwrites m_index, which is set again before it is next read.
        VaMMaxOverallShear = localutils.MAX5(m_index, VaM1, VaM2, VaM3, VaM4, VaM5)
        VaMMaxOverallShear = Math.Max(VaMMaxOverallShear, localutils.MAX5(m_index, Math.Abs(Ra1), Math.Abs(Ra2), Math.Abs(Ra3), Math.Abs(Ra4), Math.Abs(Ra5)))

        '_________________________________________________________________________________________________
        'envelope auxillary results
        VAMWMaxIntermShear = localutils.MAX5(m_index, VaMW1, VaMW2, VaMW3, VaMW4, VaMW5)

        ' Follows the case chosen by the VaMW maximum just above.
        Select Case m_index

            Case 1

                ManWMaxIntermShear = ManW1

            Case 2

                ManWMaxIntermShear = ManW2

            Case 3

                ManWMaxIntermShear = ManW3

            Case 4

                ManWMaxIntermShear = ManW4

            Case 5

                ManWMaxIntermShear = ManW5

        End Select

        ' Largest SLS hogging moment, paired with the SLS shear of the same case.
        ManSLS = localutils.MAX5(m_index, ManSLS1, ManSLS2, ManSLS3, ManSLS4, ManSLS5)

        Select Case m_index

            Case 1

                VaSLSMaxHog = VaSLS1

            Case 2

                VaSLSMaxHog = VaSLS2

            Case 3
                VaSLSMaxHog = VaSLS3

            Case 4

                VaSLSMaxHog = VaSLS4

            Case 5

                VaSLSMaxHog = VaSLS5

        End Select

        ' Largest SLS shear, paired with the SLS moment of the same case.
        VaSLS = localutils.MAX5(m_index, VaSLS1, VaSLS2, VaSLS3, VaSLS4, VaSLS5)

        Select Case m_index

            Case 1

                ManSLSMaxReac = ManSLS1

            Case 2

                ManSLSMaxReac = ManSLS2

            Case 3

                ManSLSMaxReac = ManSLS3

            Case 4

                ManSLSMaxReac = ManSLS4

            Case 5

                ManSLSMaxReac = ManSLS5

        End Select

    End Sub


    ''' <summary>
    ''' Computes the construction-stage prop reaction and deflection, using beam_span directly as
    ''' the span length.
    ''' </summary>
    Public Sub getPropForces(ByVal nospans As Integer, ByVal beam_span As Single, ByVal lLoad_dlc As Single, _
                             ByVal lLoad_reinft As Single, ByVal lLoad_dld As Single, ByVal deck_prop As Integer, _
                             ByVal defC As Single, ByRef CS_defP As Single, ByRef CS_Vpr As Single)
        Dim SPAN_1 As Single
        SPAN_1 = beam_span

        'varies with no spans
        If deck_prop = 1 Then

            'propped
            CS_defP = 0
            ' One prop uses 1.1 × total load × span for three or more spans, and 1.25 otherwise.
            ' Example: loads 2.4, 0.1 and 0.15 on span 3 with two spans give 1.25 × 2.65 × 3 =
            ' 9.9375.
            If nospans >= 3 Then
                CS_Vpr = 1.1 * (lLoad_dlc + lLoad_reinft + lLoad_dld) * SPAN_1
            Else
                CS_Vpr = 1.25 * (lLoad_dlc + lLoad_reinft + lLoad_dld) * SPAN_1
            End If

        ElseIf deck_prop = 2 Then

            'prop on cast concrete
            CS_defP = defC
            ' deck_prop 2 passes the given deflection through and always uses 1.1. Any deck_prop
            ' other than 1 or 2 gives zero for both outputs.
            CS_Vpr = 1.1 * (lLoad_dlc + lLoad_reinft + lLoad_dld) * SPAN_1

        Else
            'unprop
            CS_defP = 0
            CS_Vpr = 0

        End If

    End Sub

    ''' <summary>
    ''' Computes construction-stage forces from shared state. It sets Deck.Leff and Deck.clearSpan,
    ''' then fills CS in one of three ways: the unequal-span closed form, span-count coefficients
    ''' scaled by the effective span, or calcDoubleEqual for equal double spans with IEMflag set.
    ''' Every path except the unequal-span one ends with RedistributeBM_for_BMcheck.
    ''' </summary>
    Public Sub calcCSForces()

        Dim Leff_C As Single, clear_span As Single, defP As Single

        Dim nospans As Single

        ' Uses the same span formulas as calcCSLeff, applied to SPAN, SupWidth and propWidth.
        If Deck.Prop = 0 Then
            clear_span = (SPAN - SupWidth / 1000)
        Else
            clear_span = (SPAN / (Deck.Prop + 1)) - ((SupWidth + propWidth) / 2 / 1000)
        End If

        If typeofdeck = typeofdeck_index.Deep_Deck Then
            Deck.Leff = Math.Min((SPAN / (Deck.Prop + 1)), clear_span + (Deck.bearingW) / 1000)
        Else
            Deck.Leff = Math.Min((SPAN / (Deck.Prop + 1)), clear_span + (Deck.h) / 1000)

        End If

        ' Deck.Leff and Deck.clearSpan are stored before the analysis, so later routines see the
        ' same spans used here.
        Deck.clearSpan = clear_span

        Leff_C = Deck.Leff
        ' nospans is a Single here and is passed on to getPropForces, which takes an Integer.
        nospans = (Deck.Prop + 1) * SpanType

        '****************************************
        '           UDL ANALYSIS
        '****************************************

        Dim temp_dld As Single, temp_dlc As Single, temp_ilc As Single, temp_Reinf As Single

        ' The four-argument overload returns factored construction-stage loads.
        GetFactoredLoad_UDL(temp_dld, temp_dlc, temp_ilc, temp_Reinf)

        CS.udlT = temp_dld + temp_dlc + temp_ilc + temp_Reinf

        Dim cs_Map As Single, cs_Man As Single, cs_MaPn As Single, cs_Va As Single, cs_def As Single
        Dim cs_RLP As Single, cs_RLM As Single, Va_sag As Single, cs_xmP As Single
        Dim RcUP As Single
        Dim loc_defP As Single, loc_Vpr As Single

        ' Unequal spans use the closed form in calcUnequalSpans. The 0.01 tolerance matches
        ' calcCSForces2.
        If SpanType = spanType_index.stDOUBLEorCONTINUOUS And Math.Abs(SPAN1 - SPAN2) > 0.01 Then
            'unequal span

            Dim w As Single, wsag As Single, cs_com_dek As Single

            w = temp_ilc + temp_dlc + temp_dld
            ' The sagging load keeps a third of the imposed load, and cs_com_dek passes the deck
            ' self-weight as the short-span load.
            wsag = temp_ilc / 3 + temp_dlc + temp_dld
            cs_com_dek = temp_dld

            ' By argument order, w becomes w1, wsag becomes w2h and cs_com_dek becomes w2s. The
            ' outputs return the sagging moment, hogging moment, MaPn, deflection, sag reaction,
            ' hog reaction, Rbh, interior shear, sagging position and uplift.
            calcUnequalSpans(w, wsag, cs_com_dek, cs_Map, cs_Man, cs_MaPn, cs_def, cs_RLP, cs_RLM, cs_Va, Va_sag, cs_xmP, RcUP)

            CS.Map = cs_Map
            CS.MaPn = cs_MaPn
            CS.Man = cs_Man
            CS.Va = cs_Va
            CS.def = cs_def
            CS.RLM = cs_RLM
            CS.RLP = cs_RLP
            CS.VaM = System.Math.Abs(Va_sag)
            CS.xmP = cs_xmP
            CS.RcUP = RcUP
            ' Unequal spans get no prop reaction or prop deflection.
            CS.defP = 0
            CS.Vpr = 0

        Else


            If nospans >= 3 Then

                ' Coefficients are per unit span: moments are multiplied by Leff_C² below and
                ' shears by Leff_C. Example: dld 0.15, dlc 3, reinf 0 and ilc 1.5 give 0.012 +
                ' 0.094 × 4.5 = 0.435, and Leff_C 3 then gives 3.915.
                cs_Map = 0.08 * temp_dld + 0.094 * (temp_dlc + temp_Reinf + temp_ilc)
                cs_MaPn = 0.08 * temp_dld + 0.073 * (temp_dlc + temp_Reinf) + 0.261 * temp_ilc / 3
                cs_Man = 0.1 * temp_dld + 0.117 * (temp_dlc + temp_Reinf) + 0.25 * temp_ilc / 3

                ' Imposed load enters the shear and the reduced moments as a third; Map alone
                ' takes it in full.
                cs_Va = 1.1 * temp_dld + 1.2 * (temp_dlc + temp_Reinf) + 2.5 * temp_ilc / 3

                'calculate deflection with unfactored loads
                cs_def = 0.0069 * (lLoad.dlc + lLoad.dld + lLoad.reinft)
                ' Deflection coefficients use the unfactored lLoad values. The second line uses
                ' the ponding-inclusive dlc_SuperPonding.
                defP = 0.0069 * (lLoad.dlc_SuperPonding + lLoad.dld + lLoad.reinft)

            ElseIf nospans = 2 Then

                cs_Map = 0.07 * temp_dld + 0.096 * (temp_dlc + temp_Reinf + temp_ilc)
                cs_MaPn = 0.07 * temp_dld + 0.07 * (temp_dlc + temp_Reinf) + 0.262 * temp_ilc / 3
                cs_Man = 0.125 * temp_dld + 0.125 * (temp_dlc + temp_Reinf) + 0.25 * temp_ilc / 3

                cs_Va = 1.25 * temp_dld + 1.25 * (temp_dlc + temp_Reinf) + 2.5 * temp_ilc / 3

                'calculate deflection with unfactored loads
                cs_def = 0.0054 * (lLoad.dlc + lLoad.dld + lLoad.reinft)
                defP = 0.0054 * (lLoad.dlc_SuperPonding + lLoad.dld + lLoad.reinft)

                If AnOptions.IEMflag Then

                    ' With IEMflag set, calcDoubleEqual writes the CS values itself.
                    calcDoubleEqual(Leff_C, temp_dld, temp_dlc, temp_ilc)
                End If

            Else

                ' Spans over 3 take half the imposed load as a UDL and add temp_Mapn and temp_Vap
                ' for the other half. Example: Leff_C 4 gives temp_Mapn = 1.5/8 × 0.625 × ilc/2 =
                ' 0.1171875 × ilc/2, which is later multiplied by Leff_C² like the other
                ' coefficients.
                If Leff_C > 3 Then
                    Dim temp_Map As Single, temp_Mapn As Single, temp_Va As Single, temp_Vap As Single

                    temp_Map = 0.125 * (temp_dld + temp_dlc + temp_Reinf + temp_ilc / 2)
                    temp_Mapn = 1.5 * (temp_ilc / 2) / 2 / Leff_C * (1 - 1.5 / Leff_C)
                    temp_Va = 0.5 * (temp_dld + temp_dlc + temp_Reinf + temp_ilc / 2)
                    temp_Vap = 1.5 * (temp_ilc / 2) / Leff_C

                    cs_Map = temp_Map + temp_Mapn
                    cs_Man = 0
                    cs_Va = temp_Va + temp_Vap


                Else
                    ' Spans of 3 or less carry the whole imposed load as a UDL, which becomes
                    ' wL²/8 and wL/2 once scaled by Leff_C.
                    cs_Map = 0.125 * (temp_dld + temp_dlc + temp_Reinf + temp_ilc)
                    cs_Man = 0
                    cs_Va = 0.5 * (temp_dld + temp_dlc + temp_Reinf + temp_ilc)

                End If


                'unfact self-weight only - SLS
                cs_def = 0.013020833333333334 * (lLoad.dlc + lLoad.dld + lLoad.reinft)
                ' 0.013020833… equals 5/384. The coefficient is later multiplied by
                ' Leff_C·(Leff_C·1000)³/(Em·Ix).
                defP = 0.013020833333333334 * (lLoad.dlc_SuperPonding + lLoad.dld + lLoad.reinft)

            End If

            'propping factors on CS deflection limits

            getPropForces(nospans, Leff_C, lLoad.dlc, lLoad.reinft, lLoad.dld, Deck.Prop, cs_def, loc_defP, loc_Vpr)
            ' Every coefficient path takes its prop values from getPropForces, with Leff_C as the
            ' span and the deflection coefficient as defC.
            CS.defP = loc_defP
            CS.Vpr = loc_Vpr

            If nospans = 2 Then

                ' In this branch the assignments take effect when IEMflag is False; otherwise
                ' calcDoubleEqual has already set them.
                If (SpanType = spanType_index.stDOUBLEorCONTINUOUS And Math.Abs(SPAN1 - SPAN2) > 0.01) Or (AnOptions.IEMflag = False) Then

                    CS.Map = cs_Map * (Leff_C ^ 2) * 1.0
                    CS.MaPn = cs_MaPn * (Leff_C ^ 2) * 1.0
                    CS.Man = cs_Man * (Leff_C ^ 2) * 1.0

                    CS.Va = cs_Va * (Leff_C) * 1
                    ' Load per length times span gives the total load; multiplied by the cube of
                    ' the scaled span and divided by Em·Ix, it gives the deflection.
                    CS.def = cs_def * Leff_C * (Leff_C * 1000) ^ 3 / Deck.Em / (Deck.Ix)
                    ' Va_sag is assigned only in the unequal-span branch, so here VaM receives
                    ' zero.
                    CS.VaM = Va_sag

                End If

            Else

                CS.Map = cs_Map * (Leff_C ^ 2) * 1.0
                CS.MaPn = cs_MaPn * (Leff_C ^ 2) * 1.0
                CS.Man = cs_Man * (Leff_C ^ 2) * 1.0

                CS.Va = cs_Va * (Leff_C) * 1
                CS.def = cs_def * Leff_C * (Leff_C * 1000) ^ 3 / Deck.Em / (Deck.Ix)
                CS.VaM = Va_sag

            End If

            ' Runs after CS is filled on every equal-span path, including the IEMflag one.
            RedistributeBM_for_BMcheck()

        End If

    End Sub
    ''' <summary>
    ''' Shear force and bending moment along the span for a linearly varying load from xa to the right support.
    ''' </summary>
    Public Sub calcMV_Trap(ByRef Ma As Single, ByRef Mb As Single, ByRef Ra As Single, ByRef Rb As Single, _
                           ByRef xa As Single, ByRef xb As Single, ByRef wa As Single, ByRef wb As Single, _
                           ByRef Position() As Single, ByRef tM() As Single, ByRef tV() As Single, ByRef np As Single, _
                           ByRef beb As Single, ByRef ber As Single, ByRef L As Single)
        '	Reactions Ra and Rb
        '	returns shear force and moment
        '	along the span a distance xi from the left
        Dim sign_change As Single, Va As Single, i As Single, j As Single, deltax As Single
        Dim stemp_s As String

        Dim temp_V0 As Single, temp_M0 As Single
        Dim xi As Single, Vi0 As Single

        stemp_s = ""

        ' Rebuilds tM and tV with nPoints + 1 entries, used from index 1. Their previous contents
        ' are dropped, so each load's diagram must be summed by UpdateForces before the next call.
        ReDim tM(nPoints)
        ReDim tV(nPoints)

        ' Reactions for a load running from xa to L that varies from wa to wb. Example: wa = wb =
        ' w and xa 0 give Ra = wL/2, and Rb, the total load less Ra, is also wL/2.
        Ra = wa / 2 / L * (L - xa) ^ 2 + (wb - wa) / 6 / L * (L - xa) ^ 2
        Rb = (wa + wb) / 2 * (L - xa) - Ra

        ' The grid runs from 0 at point 1 to L at point nPoints.
        deltax = (L) / (nPoints - 1)
        Va = 0
        sign_change = 0

        For i = 1 To nPoints
            xi = deltax * (i - 1)

            ' delta provides Macaulay brackets that are zero left of xa, so the load only acts
            ' from xa onward.
            tV(i) = Ra - wa * delta(xi, xa, 1) - (wb - wa) / 2 / (L - xa) * delta(xi, xa, 2)

            tM(i) = Ra * xi - wa / 2 * delta(xi, xa, 2) - (wb - wa) / 6 / (L - xa) * delta(xi, xa, 3)
            ' Multiplying by 1000 and dividing by the widths ber and beb gives per-width values.
            ' Widths of 1000 leave the values unchanged.
            tV(i) = tV(i) * 1000 / ber
            tM(i) = tM(i) * 1000 / beb

            ' Va integrates the shear by the trapezium rule from the left support until the shear
            ' first changes sign.
            If i > 1 And sign_change = 0 Then
                If Math.Sign(tV(i)) = Math.Sign(tV(i - 1)) Then

                    Va = Va + (tV(i) + tV(i - 1)) / 2 * deltax

                Else
                    'shear changes sign within this interval - integrate in smaller steps
                    temp_M0 = tV(i - 1)

                    ' The interval where the sign changes is split into ten sub-steps to locate
                    ' the crossing. temp_M0 carries the previous shear value.
                    For j = 1 To 10

                        Vi0 = xi - deltax + deltax / 10 * j

                        temp_V0 = Ra - wa * delta(Vi0, xa, 1) - (wb - wa) / 2 / (L - xa) * delta(Vi0, xa, 2)
                        temp_V0 = temp_V0 * 1000 / ber

                        If Math.Sign(temp_V0) = Math.Sign(temp_M0) Then

                            Va = Va + (temp_V0 + temp_M0) / 2 * deltax / 10
                            temp_M0 = temp_V0

                        Else
                            ' At the crossing, the previous value counts on both sides over half a
                            ' sub-step. sign_change then stops all further integration for this
                            ' load.
                            temp_V0 = temp_M0

                            Va = Va + (temp_V0 + temp_M0) / 2 * deltax / 20
                            sign_change = -1

                            Exit For
                        End If
                    Next
                End If
            End If

            stemp_s = stemp_s & tM(i) & vbLf
        Next

        ' Reactions are scaled by ber, like the shear, so that UpdateForces can sum them.
        Ra = Ra * 1000 / ber
        Rb = Rb * 1000 / ber

        ' NS.Av keeps accumulating across calls; calcNSForces resets it before the first load.
        NS.Av = NS.Av + Va

    End Sub

    ''' <summary>
    ''' Normal-stage analysis of the slab as one span of length Leffn. With no additional loads it
    ''' uses closed-form UDL results. Otherwise it superposes the factored UDL and each line and
    ''' area load through calcMV_Trap and UpdateForces, and their unfactored deflections through
    ''' calcY_Trap and updateDeflection, then takes maxima with FindMax. Results go to NS, Fire,
    ''' Slab and Deck, and the output arrays return the summed diagrams.
    ''' </summary>
    Public Sub calcNSForces(ByRef Msum() As Single, ByRef Vsum() As Single, ByRef Defisum() As Single, ByRef DefAsum() As Single)

        Dim b_load As Single, beb As Single, ber As Single, b_eff As Single, clear_span As Single, psi_long As Single
        Dim def_load As String
        Dim cdefL As Single, cdefA As Single, cdefD As Single
        Dim DefDsum() As Single
        Dim max_def As Single, dlc As Single, dld As Single, fac As Single, fac_long As Single, deck_h As Single, slab_h As Single
        Dim i As Single, ilo As Single, ilp As Single, Ix As Single, Ixc As Single, Ixc_dyn As Single, Ixc_long As Single
        Dim Ix_dyn As Single, Ix_long As Single, Ixu As Single, Ixu_dyn As Single, Ixu_long As Single
        Dim kcount As Single, kfac As Single, Leffn As Single, load_len As Single, Leff_temp As Single
        Dim Man_coef As Single, Map_coef As Single, Ma As Single, Mb As Single, max_M As Single
        Dim MsumF() As Single
        ' np copies nPoints, the same count that calcMV_Trap and calcY_Trap use for their arrays.
        Dim np As Single = nPoints
        fac = 1
        Dim xi() As Single
        Dim location As Single, Ra As Single, Rb As Single, reinf As Single, rleft As Single, rright As Single
        Dim scs As Single, sfi As Single, self_weight As Single, ssd As Single
        Dim tDef() As Single
        Dim t_load As Single
        Dim tM(np) As Single, tV(np) As Single
        ReDim tDef(np)
        ReDim xi(np)
        ReDim Msum(np)
        ReDim Vsum(np)
        ReDim Defisum(np)
        ReDim DefAsum(np)
        ReDim DefDsum(np)
        ReDim MsumF(np)

        ' define Leff for NS
        clear_span = SPAN - SupWidth / 1000

        ' Uses the same effective-span rule as calcNSLeff.
        If typeofdeck = typeofdeck_index.Deep_Deck Then
            Leff_temp = Math.Min(SPAN, clear_span + Deck.bearingW / 1000)
        Else
            Leff_temp = Math.Min(SPAN, clear_span + Slab.h / 1000 - Deck.yp / 1000)
        End If

        Slab.Leff = Leff_temp
        Slab.clearSpan = clear_span

        Leffn = Slab.Leff

        ' FIL1 is the fire-factored share Fire.Pro of the occupancy load; FIL2 is the rest of ilo
        ' plus ilp, unfactored. Example: Fire.Pro 0.5, ilo 4, ilp 1 and a factor of 0.5 give FIL1
        ' 1.0, FIL2 3.0 and FIL 4.0.
        If curProject.icode = design_code.BS5950 Then
            FIL1 = (UKpsf.Fire * Fire.Pro * lLoad.ilo)
        Else
            FIL1 = (Europsf.psi * Fire.Pro * lLoad.ilo)
        End If

        FIL2 = (1 - Fire.Pro) * lLoad.ilo + lLoad.ilp
        FIL = FIL1 + FIL2
        ' Self-weight includes the ponding-inclusive concrete and all superimposed loads.
        self_weight = lLoad.dld + lLoad.dlc_SuperPonding + lLoad.reinft + lLoad.scs + lLoad.sfi + lLoad.ssd

        Dim udlT As Single, load_S As Single, load_D As Single, load_L As Single, Va_coef As Single, load_P As Single, w_load As Single
        Dim FIL_point As Single
        ' FIL_point is the total fire load. For the UDL pass, UpdateForces divides it by udlT to
        ' scale moments into MsumF.
        FIL_point = FIL + self_weight

        Fire.FIL1 = FIL1
        Fire.FIL2 = FIL2
        Fire.SLW = self_weight

        Dim x_load As Single, xb As Single, xa As Single

        For i = 1 To np
            Msum(i) = 0
            Vsum(i) = 0
            MsumF(i) = 0
            Defisum(i) = 0
            DefAsum(i) = 0
            DefDsum(i) = 0

            ' The grid runs from 0 to Leffn and is also copied to NS.xi.
            xi(i) = Leffn / (np - 1) * (i - 1)
            NS.xi(i) = xi(i)
        Next
        ' Reset before calcMV_Trap starts adding shear areas.
        NS.Av = 0

        ' Uses the EC_lc1 factors. Under BS5950 the combination argument is ignored.
        GetFactoredLoad_UDL(en_load_combination.EC_lc1, dld, dlc, ilo, scs, sfi, ilp, ssd, reinf)

        udlT = dld + dlc + reinf + ilo + ilp + scs + sfi + ssd
        NS.udlT = udlT

        '_________________________________________
        'section properties: 1 - short term, 2 - dynamic, 3 - long term
        ElasPro(Ixu, Ixc, 1)

        Slab.Ixu = Ixu
        Slab.Ixc = Ixc

        ' Deep decks use the cracked value alone; other decks average the uncracked and cracked
        ' values.
        If typeofdeck = typeofdeck_index.Deep_Deck Then
            Ix = Ixc
        Else
            Ix = (Ixu + Ixc) / 2
        End If
        Deck.Ix_mean = Ix
        Slab.Ix_mean = Ix

        ' Short-term dynamic properties use the cracked value for both deck types.
        ElasPro(Ixu_dyn, Ixc_dyn, 2)
        Ix_dyn = Ixc_dyn
        Deck.Ix_dyn = Ix_dyn

        ElasPro(Ixu_long, Ixc_long, 3)
        If typeofdeck = typeofdeck_index.Deep_Deck Then
            Ix_long = Ixc_long
        Else
            Ix_long = (Ixu_long + Ixc_long) / 2
        End If
        Deck.Ix_Long = Ix_long

        ' Long-term imposed share: 0.1 under BS5950, Europsf.psiS otherwise.
        If curProject.icode = design_code.BS5950 Then
            psi_long = 0.1
        Else
            psi_long = Europsf.psiS
        End If

        ' The closed form applies only when there are no additional area or line loads.
        If NUMALL = 0 And NUMALR = 0 Then

            'UDL only - simple beam equations
            Map_coef = 0.125 * udlT
            Man_coef = 0
            Va_coef = 0.5 * udlT

            ' 0.0130208… is 5/384, so NS.def = 5/384 × w·L·(1000·L)³/(Em·Ix).
            cdefL = 0.013020833333333334 * (lLoad.ilo + lLoad.ilp)
            cdefA = 0.013020833333333334 * (lLoad.scs + lLoad.ssd + lLoad.sfi)
            cdefD = 0.013020833333333334 * (psi_long * (lLoad.ilo + lLoad.ilp) + lLoad.dld + lLoad.dlc + lLoad.reinft + lLoad.sfi + lLoad.scs + lLoad.ssd)

            NS.Map = Map_coef * Leffn ^ 2 * 1.0
            NS.Man = Man_coef * Leffn ^ 2 * 1.0
            NS.Va = Va_coef * Leffn * 1
            NS.def = cdefL * Leffn * (Leffn * 1000) ^ 3 / Deck.Em / Ix
            NS.defA = cdefA * Leffn * (Leffn * 1000) ^ 3 / Deck.Em / Ix
            ' The long-term deflection uses Ix_dyn, not Ix_long.
            NS.defD = cdefD * Leffn * (Leffn * 1000) ^ 3 / Deck.Em / Ix_dyn

        Else

            'UDL over the whole span
            kcount = 1
            ' Widths of 1000 make the width scaling in the load routines neutral.
            ber = 1000
            beb = 1000
            xa = 0
            xb = Leffn

            calcMV_Trap(Ma, Mb, Ra, Rb, xa, xb, udlT, udlT, xi, tM, tV, np, beb, ber, Leffn)
            ' kcount 1 marks the UDL pass, so its moments enter MsumF scaled by FIL_point/udlT.
            UpdateForces(kcount, kfac, FIL_point, udlT, fac, np, Vsum, Msum, MsumF, tM, tV, rleft, rright, Ra, Rb)

            def_load = "L"
            load_L = lLoad.ilo + lLoad.ilp
            ' Deflections use unfactored loads. Type "L" is imposed, "S" is superimposed, and "D"
            ' is the long-term mix with psi_long on imposed load, computed on Ix_dyn.
            calcY_Trap(Ma, Mb, xa, xb, load_L, load_L, xi, tDef, np, Leffn, Ix, beb)
            updateDeflection(np, def_load, Defisum, tDef, DefAsum, DefDsum)

            def_load = "S"
            load_S = lLoad.scs + lLoad.ssd + lLoad.sfi
            calcY_Trap(Ma, Mb, xa, xb, load_S, load_S, xi, tDef, np, Leffn, Ix, beb)
            updateDeflection(np, def_load, Defisum, tDef, DefAsum, DefDsum)

            def_load = "D"
            load_D = psi_long * (lLoad.ilo + lLoad.ilp) + lLoad.dld + lLoad.dlc + lLoad.reinft + lLoad.sfi + lLoad.scs + lLoad.ssd
            calcY_Trap(Ma, Mb, xa, xb, load_D, load_D, xi, tDef, np, Leffn, Ix_dyn, beb)
            updateDeflection(np, def_load, Defisum, tDef, DefAsum, DefDsum)

            slab_h = Slab.h
            deck_h = Deck.h
            ' Any kcount other than 1 makes UpdateForces use 1/fac, so the additional loads enter
            ' MsumF unfactored.
            kcount = 2

            'additional line loads
            If NUMALR <> 0 Then

                For i = 1 To NUMALR
                    load_P = lLoad.ALR(i, 1)
                    b_load = lLoad.ALR(i, 2)
                    t_load = lLoad.ALR(i, 3)
                    x_load = lLoad.ALR(i, 4)

                    ' The load width spreads by twice its depth and twice the depth above the
                    ' deck. Example: b 100, t 50, slab 130 and deck 60 give 100 + 100 + 140 = 340.
                    b_eff = b_load + 2 * t_load + 2 * (slab_h - deck_h)

                    ' The spread is clipped to the span and converted. Example: x_load 1000 with
                    ' b_eff 340 gives xa 0.83, xb 1.17, load_len 0.34 and w_load = P/0.34.
                    xa = MAX(0, x_load - b_eff / 2) / 1000
                    xb = MIN(Leffn * 1000, x_load + b_eff / 2) / 1000
                    load_len = xb - xa
                    w_load = load_P / load_len

                    ' Live-type loads take the imposed factor; every other type takes the
                    ' permanent or superimposed factor.
                    If curProject.icode = design_code.BS5950 Then
                        If lLoad.ALRt(i) = "L" Then
                            fac = UKpsf.live
                        Else
                            fac = UKpsf.sdead
                        End If
                    ElseIf lLoad.ALRt(i) = "L" Then
                        fac = Europsf.gamq
                    Else
                        fac = Europsf.gamg
                    End If

                    ber = 1000
                    beb = 1000

                    ' Zero loads are skipped once fac is set.
                    If w_load = 0 Then Continue For

                    ' A patch from xa to xb is built as a load from xa to the end, minus the same
                    ' load from xb to the end. The subtraction is skipped when xb reaches Leffn.
                    calcMV_Trap(Ma, Mb, Ra, Rb, xa, Leffn, w_load * fac, w_load * fac, xi, tM, tV, np, beb, ber, Leffn)
                    UpdateForces(kcount, kfac, FIL_point, udlT, fac, np, Vsum, Msum, MsumF, tM, tV, rleft, rright, Ra, Rb)

                    If xb < Leffn Then
                        calcMV_Trap(Ma, Mb, Ra, Rb, xb, Leffn, -w_load * fac, -w_load * fac, xi, tM, tV, np, beb, ber, Leffn)
                        UpdateForces(kcount, kfac, FIL_point, udlT, fac, np, Vsum, Msum, MsumF, tM, tV, rleft, rright, Ra, Rb)
                    End If

                    def_load = lLoad.ALRt(i)
                    ' The unfactored deflection accumulates into the sum named by the load's type
                    ' code.
                    calcY_Trap(Ma, Mb, xa, Leffn, w_load, w_load, xi, tDef, np, Leffn, Ix, beb)
                    updateDeflection(np, def_load, Defisum, tDef, DefAsum, DefDsum)

                    If xb < Leffn Then
                        calcY_Trap(Ma, Mb, xb, Leffn, -w_load, -w_load, xi, tDef, np, Leffn, Ix, beb)
                        updateDeflection(np, def_load, Defisum, tDef, DefAsum, DefDsum)
                    End If

                    def_load = "D"
                    ' The long-term pass keeps psi_long of a live-type load and all of any other
                    ' type.
                    If lLoad.ALRt(i) = "L" Then
                        fac_long = psi_long
                    Else
                        fac_long = 1
                    End If

                    calcY_Trap(Ma, Mb, xa, Leffn, w_load * fac_long, w_load * fac_long, xi, tDef, np, Leffn, Ix_dyn, beb)
                    updateDeflection(np, def_load, Defisum, tDef, DefAsum, DefDsum)

                    If xb < Leffn Then
                        calcY_Trap(Ma, Mb, xb, Leffn, -w_load * fac_long, -w_load * fac_long, xi, tDef, np, Leffn, Ix_dyn, beb)
                        updateDeflection(np, def_load, Defisum, tDef, DefAsum, DefDsum)
                    End If
                Next

                ' UpdateForces only tells 1 from other values, so 3 behaves like 2.
                kcount = 3
            End If

            'additional area loads
            If NUMALL <> 0 Then

                For i = 1 To NUMALL
                    w_load = lLoad.all(i, 1)
                    b_load = lLoad.all(i, 2)
                    t_load = lLoad.all(i, 3)
                    xa = lLoad.all(i, 4) / 1000
                    xb = lLoad.all(i, 5) / 1000

                    b_eff = b_load + 2 * t_load + 2 * (slab_h - deck_h)

                    ' Area loads get bending and reaction widths from AverageB over their own
                    ' length, instead of the fixed 1000 used for line loads.
                    AverageB(xa, xb, b_eff, Leffn, SPAN, SpanType, beb, ber)

                    If curProject.icode = design_code.BS5950 Then
                        If lLoad.ALLt(i) = "L" Then
                            fac = UKpsf.live
                        Else
                            fac = UKpsf.sdead
                        End If
                    ElseIf lLoad.ALLt(i) = "L" Then
                        fac = Europsf.gamq
                    Else
                        fac = Europsf.gamg
                    End If

                    ' w_load is used as read from lLoad.all, with no division by a load length.
                    If w_load = 0 Then Continue For

                    calcMV_Trap(Ma, Mb, Ra, Rb, xa, Leffn, w_load * fac, w_load * fac, xi, tM, tV, np, beb, ber, Leffn)
                    UpdateForces(kcount, kfac, FIL_point, udlT, fac, np, Vsum, Msum, MsumF, tM, tV, rleft, rright, Ra, Rb)

                    If xb < Leffn Then
                        calcMV_Trap(Ma, Mb, Ra, Rb, xb, Leffn, -w_load * fac, -w_load * fac, xi, tM, tV, np, beb, ber, Leffn)
                        UpdateForces(kcount, kfac, FIL_point, udlT, fac, np, Vsum, Msum, MsumF, tM, tV, rleft, rright, Ra, Rb)
                    End If

                    def_load = lLoad.ALLt(i)
                    calcY_Trap(Ma, Mb, xa, Leffn, w_load, w_load, xi, tDef, np, Leffn, Ix, beb)
                    updateDeflection(np, def_load, Defisum, tDef, DefAsum, DefDsum)

                    If xb < Leffn Then
                        calcY_Trap(Ma, Mb, xb, Leffn, -w_load, -w_load, xi, tDef, np, Leffn, Ix, beb)
                        updateDeflection(np, def_load, Defisum, tDef, DefAsum, DefDsum)
                    End If

                    def_load = "D"
                    If lLoad.ALLt(i) = "L" Then
                        fac_long = psi_long
                    Else
                        fac_long = 1
                    End If

                    calcY_Trap(Ma, Mb, xa, Leffn, w_load * fac_long, w_load * fac_long, xi, tDef, np, Leffn, Ix_dyn, beb)
                    updateDeflection(np, def_load, Defisum, tDef, DefAsum, DefDsum)

                    If xb < Leffn Then
                        calcY_Trap(Ma, Mb, xb, Leffn, -w_load * fac_long, -w_load * fac_long, xi, tDef, np, Leffn, Ix_dyn, beb)
                        updateDeflection(np, def_load, Defisum, tDef, DefAsum, DefDsum)
                    End If
                Next
            End If

        End If

        'deflection due to prop removal
        If Deck.Prop = 0 Then
            NS.defpr = 0
        ElseIf Deck.Prop = 1 Then
            ' The prop-removal deflection reads CS.Vpr, so the construction-stage analysis must
            ' run first. Any Deck.Prop other than 0, 1 or 2 leaves NS.defpr unchanged.
            NS.defpr = 0.020833333333333332 * CS.Vpr * (Leffn * 1000) ^ 3 / Deck.Em / Ix_long
        ElseIf Deck.Prop = 2 Then
            NS.defpr = 0.035493827160493825 * CS.Vpr * (Leffn * 1000) ^ 3 / Deck.Em / Ix_long
        End If

        ' The default fire-moment position is midspan; it is replaced below when additional loads
        ' exist.
        Fire.MposMax = SPAN / 2

        If NUMALL > 0 Or NUMALR > 0 Then

            ' rleft and rright start at zero and sum every load's reactions. The larger magnitude
            ' becomes the design shear.
            NS.Va = Math.Max(Math.Abs(rleft), Math.Abs(rright))
            ' The shear length is the shear area up to zero shear divided by the reaction, with
            ' Leff/4 as the minimum. Example: Av 6, Va 4 and Leff 4 give max(1.5, 1.0) = 1.5.
            NS.Lv = Math.Max(Math.Abs(NS.Av / NS.Va), Slab.Leff / 4)

            ' FindMax returns the peak value and its position along xi.
            FindMax(Msum, xi, max_M, location)
            NS.Map = max_M
            NS.MposMax = location

            FindMax(MsumF, xi, max_M, location)
            Fire.Ma = max_M
            Fire.MposMax = location

            FindMax(Defisum, xi, max_def, location)
            NS.def = max_def
            NS.DiposMax = location

            FindMax(DefAsum, xi, max_def, location)
            NS.defA = max_def
            NS.DAposMax = location

            FindMax(DefDsum, xi, max_def, location)
            NS.defD = max_def
            NS.DDposMax = location

        End If

        'Deep deck
        If conType = 2 And typeofdeck = typeofdeck_index.Deep_Deck Then

            ' With conType 2 and a deep deck, the maxima are reduced after they are found:
            ' short-term deflections by 0.8 and long-term by 0.7.
            NS.def = 0.8 * NS.def
            NS.defA = 0.8 * NS.defA
            NS.defD = 0.7 * NS.defD

            NS.defpr = 0.8 * NS.defpr

        End If

    End Sub


    ''' <summary>
    ''' Adds one load's moment and shear diagrams to the running sums, and its reactions to rleft
    ''' and rright. kfac is recomputed here, so the value passed in is ignored.
    ''' </summary>
    Public Sub UpdateForces(ByVal kcount As Integer, ByVal kfac As Single, ByVal Wuf As Single, _
                                      ByVal udlT As Single, ByVal fac As Single, ByVal np As Single, _
                                      ByRef Vsum() As Single, ByRef Msum() As Single, ByRef MsumF() As Single, _
                                      ByVal tM() As Single, ByVal tV() As Single, ByRef rleft As Single, ByRef rright As Single, _
                                      ByRef Ra As Single, ByRef Rb As Single)
        Dim i As Single

        ' The UDL pass uses Wuf/udlT; for example, 6/10 gives 0.6. Later passes use 1/fac, so fac
        ' 1.5 gives 0.667, which removes the load factor.
        If kcount = 1 Then
            kfac = Wuf / udlT
        Else
            kfac = 1 / fac
        End If


        For i = 1 To np
            Msum(i) = Msum(i) + tM(i)
            Vsum(i) = Vsum(i) + tV(i)
            MsumF(i) = MsumF(i) + tM(i) * kfac

            ' NS.Mi and NS.Vi mirror the running totals, so after the last call they hold the full
            ' diagrams.
            NS.Mi(i) = Msum(i)
            NS.Vi(i) = Vsum(i)

        Next

        rleft = rleft + Ra
        rright = rright + Rb

    End Sub

    ''' <summary>
    ''' Adds a deflection curve into one of three sums chosen by def_Type. Any code other than "L",
    ''' "S" or "D" adds nothing, though the NS arrays are still refreshed.
    ''' </summary>
    Public Sub updateDeflection(ByRef np As Single, ByRef def_Type As String, ByRef Defisum() As Single, ByRef tDef() As Single, _
                                ByRef DefAsum() As Single, ByRef DefDSum() As Single)

        Dim i As Single

        For i = 1 To np
            If def_Type = "L" Then
                Defisum(i) = Defisum(i) + tDef(i)
            End If

            If def_Type = "S" Then
                DefAsum(i) = DefAsum(i) + tDef(i)
            End If

            If def_Type = "D" Then
                DefDSum(i) = DefDSum(i) + tDef(i)
            End If

            ' NS copies are refreshed at every point, so they match the sums after the final call.
            NS.defii(i) = Defisum(i)
            NS.defAi(i) = DefAsum(i)
            NS.defDi(i) = DefDSum(i)

        Next


    End Sub

    ''' <summary>
    ''' Factors additional area and line loads for one combination into loc_ALL and loc_ALR, from
    ''' index 1 upward. "S" and "D" loads take gamg·xi, and "L" loads take gamq·psi·psff_psf.
    ''' </summary>
    Public Sub getFactoredLoadEC_Additional(ByVal load_case As en_load_combination, ByRef loc_ALL() As Single, ByRef loc_ALR() As Single)


        Dim gampsi As Single, gamg As Double, gamq As Double, psi As Single
        ' psff_psf stays at 1 unless the fire case sets it.
        Dim psff_psf As Single = 1

        gamg = Europsf.gamg
        gamq = Europsf.gamq

        Dim xi As Single

        For i As Integer = 1 To loc_ALL.Length - 1

            Select Case load_case

                Case en_load_combination.EC_lc1
                    psi = Europsf.psi0
                    xi = 1.0#

                Case en_load_combination.EC_lc2
                    psi = 1.0
                    xi = Europsf.xi

                Case en_load_combination.sls_deflection_imposed_occupancy_partitions, en_load_combination.sls_deflection_imposed_additional_services_screeds_finishes, en_load_combination.sls_deflection_dynamic
                    psi = 1.0
                    xi = 1.0#

                ' The fire case uses unit partial factors and psi1 on live loads, and gamg and
                ' gamq stay at 1 for the rest of the call.
                Case en_load_combination.fire
                    psff_psf = Europsf.psi1
                    xi = 1.0#
                    psi = 1.0#

                    gamg = 1 'fire partial safety factors
                    gamq = 1
            End Select

            ' A type code other than S, D or L leaves gampsi at its value from the previous load.
            Select Case lLoad.ALLt(i)

                Case "S"
                    gampsi = gamg * xi

                Case "D"
                    gampsi = gamg * xi

                Case "L"
                    gampsi = gamq * psi * psff_psf

            End Select
            ' The area load value is factored as read.
            loc_ALL(i) = lLoad.all(i, 1) * gampsi
        Next


        For i As Integer = 1 To loc_ALR.Length - 1

            Select Case load_case

                Case en_load_combination.EC_lc1
                    psi = Europsf.psi0
                    xi = 1.0#

                Case en_load_combination.EC_lc2
                    psi = 1.0
                    xi = Europsf.xi

                Case en_load_combination.sls_deflection_imposed_occupancy_partitions, en_load_combination.sls_deflection_imposed_additional_services_screeds_finishes, en_load_combination.sls_deflection_dynamic
                    psi = 1.0
                    xi = 1.0#

                Case en_load_combination.fire
                    psff_psf = Europsf.psi1
                    xi = 1.0#
                    psi = 1.0#

                    gamg = 1 'fire partial safety factors
                    gamq = 1

            End Select

            Select Case lLoad.ALRt(i)

                Case "S"
                    gampsi = gamg * xi


                Case "D"
                    gampsi = gamg * xi

                Case "L"
                    gampsi = gamq * psi * psff_psf

            End Select

            ' A line load is divided by its width (÷1000) to give an intensity. Example: P 5 and
            ' width 250 give 20 × gampsi.
            loc_ALR(i) = lLoad.ALR(i, 1) / (lLoad.ALR(i, 2) / 1000) * gampsi

        Next

    End Sub


    ''' <summary>
    ''' Factors the normal-stage loads for one combination. BS5950 applies the same UK factors to
    ''' every combination. Otherwise EC_lc1 reduces imposed loads by psi0 and EC_lc2 reduces
    ''' permanent loads by xi.
    ''' </summary>
    Public Sub GetFactoredLoad_UDL(ByVal EC_combination_case As en_load_combination, ByRef dld As Single, ByRef dlc As Single, ByRef ilo As Single, ByRef scs As Single, ByRef sfi As Single, ByRef ilp As Single, ByRef ssd As Single, ByRef reinf As Single)

        If curProject.icode = design_code.BS5950 Then

            dld = lLoad.dld * UKpsf.dead
            dlc = lLoad.dlc * UKpsf.dead
            ilo = lLoad.ilo * UKpsf.live
            scs = lLoad.scs * UKpsf.sdead
            sfi = lLoad.sfi * UKpsf.sdead
            ilp = lLoad.ilp * UKpsf.live
            ssd = lLoad.ssd * UKpsf.sdead
            reinf = lLoad.reinft * UKpsf.dead

        Else

            ' A combination not listed below leaves the ByRef outputs as the caller passed them.
            Select Case EC_combination_case
                Case en_load_combination.EC_lc1

                    dld = lLoad.dld * Europsf.gamg
                    dlc = lLoad.dlc * Europsf.gamg
                    ilo = lLoad.ilo * Europsf.gamq * Europsf.psi0
                    scs = lLoad.scs * Europsf.gamg
                    sfi = lLoad.sfi * Europsf.gamg
                    ilp = lLoad.ilp * Europsf.gamq * Europsf.psi0
                    ssd = lLoad.ssd * Europsf.gamg
                    reinf = lLoad.reinft * Europsf.gamg

                Case en_load_combination.EC_lc2

                    dld = lLoad.dld * Europsf.gamg * Europsf.xi
                    dlc = lLoad.dlc * Europsf.gamg * Europsf.xi
                    ilo = lLoad.ilo * Europsf.gamq
                    scs = lLoad.scs * Europsf.gamg * Europsf.xi
                    sfi = lLoad.sfi * Europsf.gamg * Europsf.xi
                    ilp = lLoad.ilp * Europsf.gamq
                    ssd = lLoad.ssd * Europsf.gamg * Europsf.xi
                    reinf = lLoad.reinft * Europsf.gamg * Europsf.xi
                ' Deflection combinations return unfactored loads.
                Case en_load_combination.sls_deflection_imposed_occupancy_partitions, en_load_combination.sls_deflection_imposed_additional_services_screeds_finishes, en_load_combination.sls_deflection_dynamic
                    dld = lLoad.dld
                    dlc = lLoad.dlc
                    ilo = lLoad.ilo
                    scs = lLoad.scs
                    sfi = lLoad.sfi
                    ilp = lLoad.ilp
                    ssd = lLoad.ssd
                    reinf = lLoad.reinft

                ' Fire uses the ponding-inclusive concrete and psi1 on imposed loads, with no
                ' partial factors.
                Case en_load_combination.fire
                    dld = lLoad.dld
                    dlc = lLoad.dlc_SuperPonding
                    ilo = Europsf.psi1 * lLoad.ilo
                    scs = lLoad.scs
                    sfi = lLoad.sfi
                    ilp = Europsf.psi1 * lLoad.ilp
                    ssd = lLoad.ssd
                    reinf = lLoad.reinft

            End Select


        End If

    End Sub

    ''' <summary>
    ''' Factored construction stage loads: the unfactored loads multiplied by the partial safety factors of the design code.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub GetFactoredLoad_UDL(ByRef dld As Single, ByRef dlc As Single, ByRef ilc As Single, ByRef Reinf As Single)

        ' Unlike the eight-argument overload, the Eurocode path factors ilc by gamq with no psi0.
        If curProject.icode = design_code.BS5950 Then

            dld = lLoad.dld * UKpsf.dead
            dlc = lLoad.dlc * UKpsf.dead
            ilc = lLoad.ilc * UKpsf.live
            Reinf = lLoad.reinft * UKpsf.dead

        Else
            dld = lLoad.dld * Europsf.gamg
            dlc = lLoad.dlc * Europsf.gamg
            ilc = lLoad.ilc * Europsf.gamq
            Reinf = lLoad.reinft * Europsf.gamg

        End If

    End Sub

    ''' <summary>
    ''' Computes deflection along the span for a load from xam to L varying from wam to wbm. It
    ''' integrates the Macaulay moment expression twice, with a start slope chosen so the deflection
    ''' is zero at both supports.
    ''' </summary>
    Public Sub calcY_Trap(ByRef Ma As Single, ByRef Mb As Single, ByRef xam As Single, ByRef xb As Single, _
                          ByRef wam As Single, ByRef wbm As Single, ByRef Position() As Single, ByRef def() As Single, _
                          ByRef np As Single, ByRef L As Single, ByRef Ix As Single, ByRef beb As Single)
        '	Reactions Ra and Rb
        '	returns deflection
        '	along the span a distance xi from the left

        ReDim def(nPoints)

        Dim E As Single, i As Single, C2 As Single, deltax As Single
        ' Lengths are multiplied by 1000 and loads divided by 1000 to match Deck.Em and Ix.
        Dim L_mm As Single = L * 1000
        Dim slope0 As Single, Ra As Single, Rb As Single, y As Single, temp_wam As Single, temp_wbm As Single, xi As Single
        Dim temp_xam As Single = xam * 1000

        temp_wam = wam / 1000
        temp_wbm = wbm / 1000

        E = Deck.Em 'kN / mm2
        C2 = Ix

        ' Uses the same reaction formula as calcMV_Trap, in converted units.
        Ra = temp_wam / 2 / L_mm * (L_mm - temp_xam) ^ 2 + (temp_wbm - temp_wam) / 6 / L_mm * (L_mm - temp_xam) ^ 2
        Rb = (temp_wam + temp_wbm) / 2 * (L_mm - temp_xam) - Ra

        'slope at the left support
        y = -temp_wam / (24 * E * C2 * L_mm) * (L_mm - temp_xam) ^ 2 * (L_mm ^ 2 + 2 * temp_xam * L_mm - temp_xam ^ 2)
        ' For a uniform load w from 0, slope0 = −wL³/(24EI).
        y = y - (temp_wbm - temp_wam) / (360 * E * C2 * L_mm) * (L_mm - temp_xam) ^ 2 * (7 * L_mm ^ 2 + 6 * temp_xam * L_mm - 3 * temp_xam ^ 2)
        slope0 = y

        ' Uses the same grid as calcMV_Trap, built from nPoints.
        deltax = L / (nPoints - 1)

        For i = 1 To nPoints

            xi = deltax * (i - 1) * 1000

            y = slope0 * xi
            ' For the uniform example at L/2, the terms are −8/384, +4/384 and −1/384 of wL⁴/EI,
            ' which sum to −5wL⁴/(384EI).
            y = y + Ra * xi ^ 3 / 6 / E / C2 - temp_wam / 24 / E / C2 * delta(xi, temp_xam, 4)
            y = y - (temp_wbm - temp_wam) / 120 / E / C2 / (L_mm - temp_xam) * delta(xi, temp_xam, 5)

            ' The sign is flipped so downward deflection is positive, and the result is scaled by
            ' 1000/beb for the load width.
            def(i) = -y * 1000 / beb

        Next

    End Sub

    ''' <summary>
    ''' Macaulay bracket: zero left of A, and (x − A)^n from A onward. Example: delta(2.5, 1, 2) =
    ''' 2.25 and delta(0.5, 1, 2) = 0. When x equals A, a positive n gives 0.
    ''' </summary>
    Public Function delta(ByRef x As Single, ByRef A As Single, ByRef n As Single) As Single
        If x < A Then
            delta = 0
        Else
            delta = (x - A) ^ n
        End If
    End Function

    ''' <summary>
    ''' Averages effective load widths over an area load from xs to xe. beb comes from BT and ber
    ''' from BL; each is capped at 1.8 and multiplied by 1000.
    ''' </summary>
    Public Sub AverageB(ByRef xs As Single, ByRef xe As Single, ByRef bm As Single, ByRef L As Single, ByRef SPAN As Single, ByRef SpanType As Single, ByRef beb As Single, ByRef ber As Single)

        'xs - start of udl
        'xe - end of udl
        'bm - load width
        'L - analysed span
        'SPAN - span used for the distance to the nearer support
        'SpanType - type of beam/slab analysis

        Dim theff() As Single, np As Single, i As Single, deltax As Single
        Dim BT As Single, BL As Single, tBT As Single, tBL As Single
        Dim xi() As Single

        ' Eleven points give ten intervals along the load.
        np = 11

        ReDim theff(np)
        ReDim xi(np)

        'Set up integration loop
        tBT = 0
        tBL = 0

        'Interval
        deltax = (xe - xs) / (np - 1)

        For i = 0 To np - 1

            xi(i) = xs + i * deltax

            ' Each interval is evaluated at its midpoint, with theff the distance to the nearer
            ' end of SPAN.
            If i > 0 Then
                'distance to the nearer support
                theff(i) = MIN((xi(i) + xi(i - 1)) / 2, SPAN - (xi(i) + xi(i - 1)) / 2)

                ' SpanType 1 uses a spread factor of 2 for BT; every other type uses 4/3. Example:
                ' bm 500, L 4 and theff 1 give BT = 0.5 + 2 × 0.75 × 1 = 2.0 and BL = 0.5 + 0.75 =
                ' 1.25.
                If SpanType = 1 Then
                    BT = bm / 1000 + 2 * (1 - theff(i) / L) * theff(i)
                Else
                    BT = bm / 1000 + 4 / 3 * (1 - theff(i) / L) * theff(i)
                End If

                BL = bm / 1000 + (1 - theff(i) / L) * theff(i)

                ' Intervals 1 and np − 1 count at half their width; the rest count at full width.
                If i = 1 Or i = (np - 1) Then
                    tBT = tBT + BT * deltax / 2
                    tBL = tBL + BL * deltax / 2
                Else
                    tBT = tBT + BT * deltax
                    tBL = tBL + BL * deltax
                End If

            End If

        Next

        ' Dividing by the load length averages the widths, so xe must differ from xs.
        beb = tBT / (xe - xs)
        ber = tBL / (xe - xs)

        ' In the example, 2.0 is capped to 1.8 and returns 1800, while 1.25 returns 1250.
        beb = MIN(beb, 1.8) * 1000
        ber = MIN(ber, 1.8) * 1000
    End Sub

    ''' <summary>
    ''' Forces and deflection of the deck over two unequal spans
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub calcUnequalSpans(ByRef w1 As Single, ByRef w2h As Single, ByRef w2s As Single, ByRef Msag As Single, ByRef Mhog As Single, _
                                ByRef MaPn As Single, ByRef defC_max As Single, ByRef Ras As Single, ByRef Rah As Single, ByRef Rbh As Single, _
                                ByRef VaM As Single, ByRef xc_max As Single, ByRef RcUP As Single)

        ' Two-span closed form for unequal spans. The long span takes Deck.Leff, and the short
        ' span is reduced by the same amount.
        Dim xsl As Single, wl As Single, CD As Single
        Dim L1 As Single, L2 As Single

        xsl = Deck.Leff
        ' Example: SPAN1 4, SPAN2 3 and Leff 3.9 give wl 2.9, so L1 is 3.9 and L2 is 2.9.
        wl = MIN(SPAN1, SPAN2) + (xsl - MAX(SPAN1, SPAN2))

        L1 = MAX(xsl, wl)
        L2 = MIN(xsl, wl)

        ' Interior support moment of a two-span continuous beam with w1 on L1 and w2h on L2.
        Mhog = (w1 * L1 ^ 3 + w2h * L2 ^ 3) / 8 / (L1 + L2)
        ' Rbh under the same loads; calcCSForces stores it as CS.Va.
        Rbh = (w1 * L1 ^ 2 * (L1 + 4 * L2) + _
                    w2h * L2 ^ 2 * (L2 + 4 * L1)) / _
                    8 / L1 / L2

        'Sag
        Ras = (w1 * L1 ^ 2 * (3 * L1 + 4 * L2) - _
            w2s * L2 ^ 3) / 8 / L1 / (L1 + L2)

        Dim xc As Single
        ' xc equals Ras/w1, the zero-shear point in the long span.
        xc = (w1 * L1 ^ 2 * (3 * L1 + 4 * L2) - _
                w2s * L2 ^ 3) / 8 / w1 / L1 / (L1 + L2)
        xc_max = xc

        ' The sagging moment is Ras·xc − w1·xc²/2, taken at the zero-shear point.
        Msag = Ras * xc - w1 * xc ^ 2 / 2

        'deflection with unfactored loads
        wl = lLoad.dlc + lLoad.dld
        ' wl and xsl are reused here. wl now holds the unfactored concrete and deck load, and xsl
        ' the end reaction that load gives.
        xsl = (wl * L1 ^ 2 * (3 * L1 + 4 * L2) - wl * L2 ^ 3) / 8 / L1 / (L1 + L2)

        Dim xi As Single, m As Single, x_defmax As Single
        Dim defC_1 As Single

        xi = 0
        defC_max = 0
        x_defmax = 0
        ' Samples the long span 51 times and keeps the largest positive deflection and its
        ' position.
        m = 51
        CD = L1 / (m - 1)

        For i As Single = 1 To m
            xi = xi + CD
            ' The expression is zero at both ends of L1 and uses the end reaction xsl with the
            ' uniform load wl.
            defC_1 = 1 / Deck.Em / Deck.Ix * (-xsl * xi ^ 3 / 6 + wl * xi ^ 4 / 24 + (xsl * L1 ^ 2 / 6 - wl * _
                      L1 ^ 3 / 24) * xi) * 10 ^ 9

            If defC_1 > defC_max Then
                x_defmax = xi
                defC_max = defC_1
            End If
        Next

        ' Same as the sagging case but with w2h on the short span, giving the reaction and moment
        ' paired with hogging.
        xc = (w1 * L1 ^ 2 * (3 * L1 + 4 * L2) - w2h * L2 ^ 3) / 8 / w1 / L1 / (L1 + L2)
        Rah = (w1 * L1 ^ 2 * (3 * L1 + 4 * L2) - w2h * L2 ^ 3) / 8 / L1 / (L1 + L2)
        MaPn = Rah * xc - w1 * xc ^ 2 / 2

        ' Shear just left of the interior support: the end reaction less the load on L1.
        VaM = Rah - w1 * L1

        'uplift at the end support
        Dim Lr1 As Single, Lr2 As Single
        Lr1 = L1
        Lr2 = MIN(SPAN1, SPAN2)
        ' End reaction of the short span, with deck self-weight on it and w1 on the long span.
        RcUP = lLoad.dld * Lr2 ^ 2 * (3 * Lr2 + 4 * Lr1) - w1 * Lr1 ^ 3
        RcUP = RcUP / 8 / Lr2 / (Lr1 + Lr2)


    End Sub

    ''' <summary>
    ''' Equal double-span construction analysis using the shared double_equal solver. When noruns is
    ''' 1, the first call sets it to 2, reloads loads and calls calcCSForces; when that reaches this
    ''' routine again, the nested call runs the cases and the outer call then exits. Case 1 uses
    ''' coefficients. Case 2 uses factored loads and case 3 unfactored loads, each with and without
    ''' ponding, and both iterate the hogging stiffness.
    ''' </summary>
    Public Sub calcDoubleEqual(ByVal L As Double, ByVal dld As Single, ByVal dlc As Single, _
                               ByVal ilc As Single)

        Dim noruns As Integer, nospans As Integer
        Dim calc_flag As Single, Ixh As Single, reinf As Single, dlcp As Single
        Dim coef_MaPn As Single, coef_Man As Single, coef_Va As Single, coef_def As Single
        Dim Man1 As Single, MaPn1 As Single, Va1 As Single, R_zero As Single, V_zero As Single
        Dim Vmax As Single, Mmax As Single, Mhmax As Single, Msmax As Single
        Dim Va2 As Single, Ra2 As Single, VaM2 As Single
        Dim ymax As Single, sigma_max As Single

        With double_equal
            noruns = .noruns
            If noruns = 1 Then
                ' Init runs only on the first run, so solver state carries into the nested call.
                .Init()
            End If

            .inp_SPAN = L
            ' The stiffnesses come from Deck second moments and modulus, scaled by powers of 1000.
            .inp_EIh = Deck.Ixh / 1000 ^ 4 * Deck.Em * 1000 ^ 3
            .inp_EIs = Deck.Ix / 1000 ^ 4 * Deck.Em * 1000 ^ 3

            'simple beam coefficients
            coef_MaPn = 0.07 * dld + 0.07 * dlc + 0.262 * ilc / 3
            coef_Man = 0.125 * dld + 0.125 * dlc + 0.25 * ilc / 3
            coef_Va = 1.25 * dld + 1.25 * dlc + 2.5 * ilc / 3
            ' Uses the equal two-span coefficients of calcCSForces, but coef_def leaves out
            ' reinforcement.
            coef_def = 0.0054 * (lLoad.dlc + lLoad.dld)

            nospans = (Deck.Prop + 1) * SpanType

            ' Follows the getPropForces rules, without reinforcement in the load.
            If Deck.Prop = 1 Then
                CS.defP = 0
                If nospans >= 3 Then
                    CS.Vpr = 1.1 * (lLoad.dlc + lLoad.dld) * L
                Else
                    CS.Vpr = 1.25 * (lLoad.dlc + lLoad.dld) * L
                End If
            ElseIf Deck.Prop = 2 Then
                CS.defP = coef_def
                CS.Vpr = 1.1 * (lLoad.dlc + lLoad.dld) * L
            Else
                CS.defP = 0
                CS.Vpr = 0
            End If

            CS.MaPn = coef_MaPn * L ^ 2 * 1.0
            CS.Man = coef_Man * L ^ 2 * 1.0
            CS.Va = coef_Va * L * 1.0
            CS.def = coef_def * L * (L * 1000) ^ 3 / Deck.Em / Deck.Ix

            ' CS.def1 keeps the deflection from before the reload, which becomes the case 1 value
            ' without ponding.
            If noruns = 1 Then
                .noruns = 2
                CS.def1 = CS.def
                ' calcLoads refreshes lLoad, and the local loads are reread from it before the
                ' nested calcCSForces.
                calcLoads(conStage, calc_flag)
                dld = lLoad.dld
                dlc = lLoad.dlc
                ilc = lLoad.ilc
                lLoad.dlcP_case1 = lLoad.dlcp
                calcCSForces()
                ' Ends the outer call; by this point the nested call has already run every case.
                If .noruns = 2 Then Exit Sub
            End If

            Deck.Ixh_h_case1 = Ixh

            Man1 = CS.Man
            MaPn1 = CS.MaPn
            Va1 = CS.Va
            R_zero = 0
            V_zero = 0
            Vmax = CS.Va * 1000
            Mmax = Math.Max(Man1, MaPn1)

            ' In the nested call, CS.def1 still holds the outer call's value and CS.def the
            ' reloaded one, giving the case 1 pair.
            CS.def_Case1exclPond = CS.def1
            CS.def_Case1inclPond = CS.def

            CS.def = 0
            CS.def1 = 0

            'case 2 - factored loads
            calcLoads(conStage, calc_flag)
            reinf = 0
            GetFactoredLoad_UDL(dld, dlc, ilc, reinf)

            .inp_EIh = Deck.Ixh / 1000 ^ 4 * Deck.Em * 1000 ^ 3
            .inp_EIs = Deck.Ix / 1000 ^ 4 * Deck.Em * 1000 ^ 3
            ' Span 1 carries all construction loads and span 2 only dld, both scaled ×1000 for the
            ' solver.
            .inp_w1 = (dld + dlc + ilc) * 1000
            .inp_w2 = dld * 1000

            ' Updates inp_EIh on the solver and returns the converged hogging second moment in
            ' Ixh.
            calcDoubleEqual_iterative(Ixh)

            ' Largest deflection magnitude of the two spans, ×1000.
            CS.def1 = Math.Max(Math.Abs(.res_d1), Math.Abs(.res_d2)) * 1000
            CS.def = CS.def1

            'include ponding
            calcLoads(conStage, calc_flag)
            lLoad.dlcP_case2 = lLoad.dlcp
            dlcp = lLoad.dlcp

            ' Ponding adds dlcp to span 1 only.
            .inp_w1 = (dld + dlc + ilc + dlcp) * 1000
            .inp_w2 = dld * 1000

            calcDoubleEqual_iterative(Ixh)

            CS.def = Math.Max(Math.Abs(.res_d1), Math.Abs(.res_d2)) * 1000
            CS.def_Case2exclPond = CS.def1
            CS.def_Case2inclPond = CS.def
            Deck.Ixh_s_case2 = Ixh

            ' Results are scaled back by 1000. Va2 sums both support shears, and VaM2 keeps
            ' res_S1.
            Mhmax = .res_Mhmax / 1000
            Msmax = .res_Msmax / 1000
            Va2 = (.res_S1 + .res_S2) / 1000
            Ra2 = .res_R_a / 1000
            VaM2 = .res_S1 / 1000

            ' The larger of the case 1 coefficient result and the case 2 solver result governs.
            CS.Man = Math.Max(Man1, Mhmax)
            CS.Map = Math.Max(MaPn1, Msmax)

            ' When case 1 governs hogging, the companion shear and reaction are set to zero.
            If Man1 >= Mhmax Then
                CS.MaPn = MaPn1
                CS.VaM = V_zero
                CS.RLM = R_zero
            Else
                CS.MaPn = Msmax
                CS.VaM = VaM2
                CS.RLM = Ra2
            End If

            If MaPn1 >= Msmax Then
                CS.RLP = R_zero
            Else
                CS.RLP = Ra2
            End If

            CS.Va = Math.Max(Va1, Va2)

            ' Compares half of the Vmax taken from CS.Va with the larger solver shear, both at
            ' solver scale.
            Vmax = Math.Max(Vmax / 2, Math.Max(.res_S1, .res_S2))
            Mmax = Math.Max(Mmax, Math.Max(Mhmax, Msmax))

            ' Stores the governing values on the solver object.
            .pri_MAX_MOMENT = Mmax
            .pri_MAX_SHEAR = Vmax / 1000
            .pri_MAX_REACTION = Math.Max(Va1, Va2)

            'case 3 - unfactored loads without ponding
            CS.def = 0
            CS.def1 = 0

            dld = lLoad.dld
            ' Case 3 without ponding uses the unfactored concrete load without ponding, on both
            ' spans equally.
            dlc = lLoad.dlc_no_ponding_unfact

            .inp_w1 = (dld + dlc) * 1000
            .inp_w2 = (dld + dlc) * 1000

            calcDoubleEqual_iterative(Ixh)

            CS.def1 = Math.Max(Math.Abs(.res_d1), Math.Abs(.res_d2)) * 1000
            CS.def = CS.def1

            'include ponding
            calcLoads(conStage, calc_flag)
            lLoad.dlcP_case3 = lLoad.dlcp

            dld = lLoad.dld
            dlc = lLoad.dlc

            ' After calcLoads, dlc is reread so the ponding-inclusive load applies.
            .inp_w1 = (dld + dlc) * 1000
            .inp_w2 = (dld + dlc) * 1000

            calcDoubleEqual_iterative(Ixh)
            Deck.Ixh_sls_case3 = Ixh

            CS.def = Math.Max(Math.Abs(.res_d1), Math.Abs(.res_d2)) * 1000
            CS.def_Case3exclPond = CS.def1
            CS.def_Case3inclPond = CS.def

            'SLS stresses
            ymax = MAX(Deck.yp, Deck.h - Deck.yp)
            ' Stress is moment ×1000 over the elastic modulus I/ymax. Hogging uses the converged
            ' case 3 second moment.
            CS.sigma_sag_sls = .res_Msmax * 1000 / (Deck.Ix / ymax)
            CS.sigma_hog_sls = .res_Mhmax * 1000 / (Deck.Ixh_sls_case3 / ymax)

            ' Utilisation ratios against Deck.py.
            ufs.sls_sigma_hog = CS.sigma_hog_sls / Deck.py
            ufs.sls_sigma_sag = CS.sigma_sag_sls / Deck.py

            sigma_max = Math.Max(ufs.sls_sigma_hog, ufs.sls_sigma_sag)
            ' ufs.cs only ever rises here, so a higher earlier utilisation is kept.
            If ufs.cs < sigma_max Then
                ufs.cs = sigma_max
            End If
        End With

    End Sub

    ''' <summary>
    ''' Iterates the equal double-span solver until the peak support shear settles. Each pass
    ''' updates the hogging stiffness from that shear, and the final second moment returns in Ixh
    ''' and in inp_EIh.
    ''' </summary>
    Public Sub calcDoubleEqual_iterative(ByRef Ixh As Single)

        Dim W As Single, VaIL As Single
        ' The starting values differ by more than 5, so the loop always runs at least once.
        Dim shear_a As Single = 0
        Dim defC As Single, Ixh_new As Single
        Dim shear_b As Single = 100
        Dim strix As String = ""
        Dim EIhn As Single, d5 As Single, d1 As Single, d2 As Single, d3 As Single, d4 As Single
        Dim EIhog_k As Single, EIhog_m As Single
        Dim itterate_calc As Boolean

        itterate_calc = (Not defC = 0)
        chkV(itterate_calc, W, VaIL, d1, d2, d3, d4, d5, strix)
        defC = itterate_calc

        '______________________________________________________________

        With double_equal
            'repeat until the maximum shear has converged
            Do While Math.Abs(shear_a - shear_b) > 5

                ' This solve uses the current stiffness, and its peak shear drives the update.
                double_equal.solver()
                shear_a = MAX(CSng(double_equal.res_S1), CSng(double_equal.res_S2))

                EIhog_k = Deck.EIhog_k
                EIhog_m = Deck.EIhog_m
                ' The new hogging second moment is Deck.Ixh × (k + m × shear/(CS.Vr·1000)), never
                ' less than 0.001, and always starts from Deck.Ixh, not the previous pass.
                ' Example: Deck.Ixh 100, k 0.9, m 0.2, shear 5000 and Vr 10 give 100 × (0.9 + 0.1)
                ' = 100.
                Ixh_new = Math.Max(0.001, Deck.Ixh * (EIhog_k + EIhog_m * (shear_a / (CS.Vr * 1000))))
                EIhn = Ixh_new * Deck.Em / 1000

                ' EIhn divides by 1000 to reach the solver's stiffness scale.
                .inp_EIh = EIhn
                Ixh = Ixh_new

                ' A second solve with the new stiffness. The loop ends once this peak shear is
                ' within 5 of the first solve's, and the loop has no limit on passes.
                double_equal.solver()
                shear_b = MAX(CSng(double_equal.res_S1), CSng(double_equal.res_S2))

            Loop

        End With

    End Sub
End Module
