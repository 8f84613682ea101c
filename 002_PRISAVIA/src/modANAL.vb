' Runs the design checks for a composite slab on profiled steel decking, to BS5950 or EC3/EC4 as
' set by curProject.icode. Analyse is the driver. By its anCode it resets state, builds loads with
' calcLoads and gets forces, then runs the checks for the stage held in the shared conStage: 1
' before the concrete has hardened, 2 for the normal stage. It finishes with the fire check. The
' methods mostly work through shared module-level records (Deck, Slab, Bar, lLoad, CS, NS, Fire,
' Punch), so call order matters: for Eurocode the normal-stage chkBM fills the shears, shear spans
' and PIM results that chkShearBond, chkV, chkPunchShear and MinimumTransverseBar read, and
' calcPIMdeflection must precede chkNSDeflection and chkDynamics. Each check stores its ratio in a
' ufs field and raises the running maximum ufs.cs, ufs.ns, ufs.def or ufs.Fire, which Analyse
' combines into ufs.MAX.
Imports pelnoRo.lorvaraEurocodeLibrary
Imports pelnoRo.lorvaraEurocodeLibrary.EC_slab_member_check
Imports pelnoRo.lorvaraEurocodeSupportCalcs
Imports CommonTypes = pelnoRo.lorvaraEurocodeTypes.common.types
Imports SlabTypes = pelnoRo.lorvaraEurocodeTypes.slab.types

Partial Public Module modANAL

    ''' <summary>
    ''' Runs the phases chosen by anCode. "INIT" resets results and derived bar data, "CONS" runs
    ''' the construction stage, "NORM" runs the normal stage and fire (only without permanent
    ''' formwork), and "ALL" runs all three in that order; any other value runs only the common
    ''' set-up. FAIL is cleared only for "INIT" or "ALL", so with other codes it holds whatever the
    ''' checks write. A non-zero lError_Code sends control to ErrorHandler, which sets FAIL, but the
    ''' early exits after MinimumMesh leave without updating ufs.MAX.
    ''' </summary>
    Public Sub Analyse(ByRef FAIL As Boolean, ByRef anCode As String)
        Dim Abpm, Ap, bR, clearSpan, db, dc, ds, dsd As Single
        Dim rslt_pim_LC1 As EC_slab_PIM.pim_results_type
        Dim rslt_pim_LC2 As EC_slab_PIM.pim_results_type
        Dim spanType_index_old As spanType_index
        Dim strFailLoad As String = String.Empty
        Dim fc, frequency, LoadType As Single
        Dim Prop_no_items As Integer
        Dim PunchVdes, PunchVmax, shearA, SLW As Single
        Dim correct_for_concrete_only_depth As Boolean = False
        Dim UF, v, vc, Vcd, VRc, VRp, VS, W_total, z As Single
        Dim cp As Single

        Prop_no_items = 0
        ' Initialises the CS, NS and Fire records before any stage writes into them. ufs.cs,
        ' ufs.ns and ufs.def are cleared only for "INIT" or "ALL", so a "CONS" or "NORM" call
        ' raises them from their earlier values.
        NS.Initialize()
        CS.Initialize()
        Fire.initialize()

        ' InitFlag makes outputReset run only on the first call after the flag is set, because it
        ' is cleared straight after.
        If InitFlag = True Then
            Call outputReset()
            InitFlag = False
        End If

        ' A construction-only run zeroes the stored deck deflections because calcLoads reads
        ' CS.def to size the ponding load; values left from an earlier run would add ponding
        ' before the new deflection is known.
        If anCode = "CONS" Then
            CS.def = 0.0 : CS.def1 = 0.0 : CS.defSuperPonding = 0.0
        End If

        ' EC3-4: concrete strength and secant modulus from the material options
        Select Case curProject.icode
            ' Eurocode only: getConcreteStrength returns fcu and Ecm for the national annex,
            ' concrete type and dry density. Slab.type 0 maps to normal weight and 1 to
            ' lightweight; any other value leaves concreteType at its default.
            Case design_code.EC3_EC4
                Dim fck_EC As Double = Slab.fck
                Dim fcu_EC As Double = Double.NaN
                Dim Ecm_EC As Double = Double.NaN
                Dim concreteType As SlabTypes.en_EC_concrete_type
                Select Case Slab.type
                    Case 0
                        concreteType = SlabTypes.en_EC_concrete_type.NWC
                    Case 1
                        concreteType = SlabTypes.en_EC_concrete_type.LWC
                End Select
                Dim materialOptions As New EC_loading_and_material_options
                materialOptions.getConcreteStrength(curProject.iNAD, concreteType, Slab.rhoD, fck_EC, fcu_EC, Ecm_EC)
                ' A user-entered fcu is kept; only a zero is replaced by the derived value.
                If Slab.fcu = 0 Then Slab.fcu = fcu_EC
                ' Ecm is divided by 1000 to match the scale of Deck.Em, which the module, like
                ' Slab.Ecm, turns into pascals with a factor of 1e9. This keeps Deck.Em / Slab.Ecm
                ' in ElasPro a modular ratio: 33000 becomes 33, and with Deck.Em of 210 the ratio
                ' is about 6.4.
                Slab.Ecm = Ecm_EC / 1000.0
        End Select

        If (anCode = "INIT") Or (anCode = "ALL") Then
            ' FAIL and the three running maxima are cleared only for these codes; ufs.Fire is not
            ' reset here.
            FAIL = False
            Err.Clear()
            ufs.cs = 0.0 : ufs.ns = 0.0 : ufs.def = 0.0

            ' For BS5950 the deck modulus is set to 205 whatever was entered; the Eurocode path
            ' keeps a user value and replaces only an unset zero with 210.
            If curProject.icode = design_code.BS5950 Then
                Deck.Em = 205.0
            Else
                If Deck.Em = 0 Then Deck.Em = 210.0
            End If

            ' Single bar area from its diameter, then the area per metre width with one bar per
            ' deck pitch Deck.st: a 12 mm bar gives 113.1 mm², and at a 300 mm pitch 377 mm² per
            ' metre.
            Bar.A = 3.1415926 * Bar.dia ^ 2 / 4.0
            Bar.Apm = Bar.A * 1000 / Deck.st
            Call getMeshdia()
            ' The ponding increment and the deflections are zeroed so the first calcLoads of this
            ' run starts from the plain wet-concrete load.
            lLoad.dlcp = 0.0
            CS.def = 0.0 : CS.def1 = 0.0 : CS.defSuperPonding = 0.0
        End If
        ' Double or continuous decks take the longer of the two spans, e.g. 3.2 and 3.6 give 3.6,
        ' so lengths later derived from SPAN use the longer span; every other span type uses
        ' SPAN1.
        If SpanType = spanType_index.stDOUBLEorCONTINUOUS Then
            SPAN = Math.Max(SPAN1, SPAN2)
        Else
            SPAN = SPAN1
        End If

        If (anCode = "CONS") Or (anCode = "ALL") Then

            conStage = 1
            ' When the construction stage is to be treated as simply supported, SpanType is
            ' switched to single for the whole construction block. correct_for_concrete_only_depth
            ' marks that the original value must be put back after the block.
            If AnOptions.SimplySupportedCS = True Then
                spanType_index_old = SpanType
                SpanType = spanType_index.stSINGLE
                correct_for_concrete_only_depth = True
            End If

            ' calcLoads takes its stage ByRef as a Single, so the module's conStage is passed
            ' through cp and copied back afterwards.
            cp = conStage
            Call calcLoads(cp, Vcd)
            conStage = cp

            ' Span count for the construction checks: props plus one, multiplied by the numeric
            ' value of SpanType. ShearResistance_EC and chkCSDeflection treat any value above 1 as
            ' a multi-bay deck.
            Prop_no_items = (Deck.Prop + 1) * SpanType

            ' effective length and clear span for the construction stage
            If curProject.icode = design_code.EC3_EC4 Then
                Dim procced_with_additional_loads As Boolean = False
                Dim error_msg_4_conditional_load_proceedance As String = String.Empty
                Dim EffectiveLength1 As Double = Double.NaN
                Dim intnospans As spanType_index = SpanType
                Dim bearing_width As Double = Deck.bearingW
                Dim height_profile As Double = Deck.h
                Dim spanLength As Double = SPAN
                Dim Deck_prop As Short = Deck.Prop
                Dim slab_supportWidth As Double = SupWidth
                Dim Deck_propWidth As Double = propWidth
                Dim No_items As Double = Prop_no_items
                Dim distance_between_element_supports As Double = clearSpan
                'calculate effective and clear span dist
                calcCSLeff(intnospans, bearing_width, height_profile, spanLength, Deck_prop, slab_supportWidth, Deck_propWidth, No_items, distance_between_element_supports, EffectiveLength1)
                clearSpan = distance_between_element_supports
                Prop_no_items = No_items
                Deck.clearSpan = clearSpan
                Deck.Leff = EffectiveLength1

                ' The permanent construction load passed to calcCSForces2 is the deck self-weight
                ' plus reinforcement. The construction imposed load ilc fills both imposed-load
                ' arguments, and the wet-concrete load dlcW goes in separately.
                Dim LOADxGAMMA As Double = lLoad.dld + lLoad.reinft
                Dim gll1 As Double = lLoad.ilc
                Dim gll2 As Double = lLoad.ilc
                Dim dlcsWandLOADsxGAMMAf As Double = lLoad.dlcW

                ' Deck stiffnesses for the force analysis, scaled by 1000. When no hogging second
                ' moment Deck.Ixh is given, the sagging value is used for both signs of moment.
                Dim EIsagp As Double = Deck.Ix * Deck.Em * 1000
                Dim EIhog As Double = 0
                If Deck.Ixh <> 0.0 Then
                    EIhog = Deck.Ixh * Deck.Em * 1000
                Else
                    EIhog = Deck.Ix * Deck.Em * 1000
                End If
                'calculate ULS shear resistance
                Dim fbv As Double
                Dim V_bRd As Double
                Dim UF_shear As Double
                ' The shear resistance is an input to calcCSForces2, so it is found first. It is
                ' divided by 1000, as chkV does, before being stored in Deck.Vr.
                Call ShearResistance_EC(Prop_no_items, fbv, V_bRd, UF_shear)
                V_bRd = V_bRd / 1000.0
                Deck.Vr = V_bRd

                Dim proceed_flag As Boolean = False
                Dim proceed_msg As String = String.Empty
                Dim def As Double = Double.NaN
                Dim sagM_Rd As Double = Deck.MrP
                Dim defModIteration As Boolean = False
                Dim pd_F As Double = 0.0

                Dim Map, RLP, xmP, ManW, MaPn, RLM, VaW, VaMW, VaWMaxReac, ManWMaxReac, VaMWMaxReac, VaMMaxOverallShear, VAMWMaxIntermShear, ManWMaxIntermShear As Double
                Dim ManSLS, VaSLSMaxHog, VaSLS, ManSLSMaxReact, RcUP, def1, cz_c, defdp As Double
                ' A propped deck is analysed as equal bays between the supports and the props.
                Dim bay1 As Double = SPAN1, bay2 As Double = SPAN2, bay3 As Double = SPAN3
                ' With props, the span is split into equal bays: a 6 m span with 2 props gives
                ' three 2 m bays. Without props, SPAN1 to SPAN3 are used as entered.
                If Deck.Prop > 0 Then bay1 = SPAN / (Deck.Prop + 1) : bay2 = bay1 : bay3 = bay1
                ' calcCSForces2 returns the factored and serviceability moments, shears and
                ' reactions, the deflections def1, def and defdp, a revised concrete load cz_c,
                ' whether ponding was applied and the redistribution percentage pd_F.
                calcCSForces2(bay1, bay2, bay3, EffectiveLength1, EIsagp, EIhog, V_bRd, Slab.rhoW, sagM_Rd, Deck.EIhog_k, Deck.EIhog_m, Europsf.gamg, Europsf.gamq, LOADxGAMMA, gll1, gll2, dlcsWandLOADsxGAMMAf, Prop_no_items, Deck.Prop, Deck.Em, Deck.Ix, _
                            Map, RLP, xmP, ManW, MaPn, RLM, VaW, VaMW, VaWMaxReac, ManWMaxReac, VaMWMaxReac, VaMMaxOverallShear, VAMWMaxIntermShear, ManWMaxIntermShear, _
                            ManSLS, VaSLSMaxHog, VaSLS, ManSLSMaxReact, RcUP, def1, def, cz_c, defdp, procced_with_additional_loads, error_msg_4_conditional_load_proceedance, defModIteration, pd_F)
                ' defdp becomes the ponding increment. A zero cz_c keeps the wet-concrete load
                ' dlcW; otherwise cz_c replaces both dlc and dlcW for the checks that follow.
                lLoad.dlcp = defdp
                lLoad.dlc = cz_c
                If cz_c = 0 Then
                    lLoad.dlc = dlcsWandLOADsxGAMMAf
                    lLoad.dlcW = dlcsWandLOADsxGAMMAf
                Else
                    lLoad.dlc = cz_c : lLoad.dlcW = cz_c
                End If
                ' CS.Va is filled from RLP as well as CS.RLP, so ShearResistance_EC, which reads
                ' CS.Va for a single bay, gets the end reaction from this analysis.
                CS.Map = Map : CS.RLP = RLP : CS.Va = RLP : CS.xmP = xmP : CS.ManW = ManW : CS.MaPn = MaPn : CS.RLM = RLM : CS.VaW = VaW
                CS.VaMW = VaMW : CS.VaWMaxReac = VaWMaxReac : CS.ManWMaxReac = ManWMaxReac : CS.VaMWMaxReac = VaMWMaxReac : CS.VaMMaxOverallShear = VaMMaxOverallShear
                CS.VAMWMaxIntermShear = VAMWMaxIntermShear : CS.ManWMaxIntermShear = ManWMaxIntermShear : CS.ManSLS = ManSLS
                CS.VaSLSMaxHog = VaSLSMaxHog : CS.VaSLS = VaSLS : CS.ManSLSMaxReact = ManSLSMaxReact
                CS.RcUP = RcUP : CS.def = def : CS.def1 = def1 : CS.pdist = pd_F
                ' chkCSDeflection reads isPondingApplied to pick its deflection limit, so the flag
                ' must be set before that check runs.
                AnOptions.isPondingApplied = defModIteration
            Else
                ' BS5950 runs its own force analysis once. It writes CS.def, which is copied to
                ' CS.def1 so that both deflection fields agree.
                double_equal = New Class_Analysis_3
                double_equal.noruns = 1
                Call calcCSForces()
                CS.def1 = CS.def
            End If

            Dim dummy As String = ""
            ' MinimumMesh runs before the checks. A non-zero lError_Code leaves Analyse at once,
            ' without Analyse itself setting FAIL or ufs.MAX.
            Call MinimumMesh(FAIL, dummy)
            If lError_Code <> 0 Then Exit Sub

            If curProject.icode = design_code.BS5950 Then
                ' BS5950: the loads and forces depend on the reinforcement area
                cp = conStage
                ' This second calcLoads sees the CS.def produced by the first calcCSForces, so any
                ' BS5950 ponding increment in lLoad.dlcp now reflects the computed deflection
                ' before the forces are recalculated.
                Call calcLoads(cp, Vcd)
                conStage = cp

                Call calcCSForces()
            End If

            ' calcResistances seeds the CS resistances from the deck's nominal values. chkV, run
            ' before chkBMV, replaces CS.Vr, which chkBMV then uses. chkWebCrush, run before
            ' chkWCandBM, replaces CS.Pw, which chkWCandBM then uses.
            Call calcResistances()
            Call chkBM(FAIL, Ap, dc, ds, dsd, Abpm, db, z, fc, UF, strix, rslt_pim_LC1, rslt_pim_LC2)
            Call chkV(FAIL, bR, ds, v, vc, VRc, VRp, UF, strix)
            Call chkWebCrush(FAIL, strix)
            Call chkBMV(FAIL, strix)
            Call chkWCandBM(FAIL, strix)
            ' Prop_no_items is passed as the span count, so the internal-support serviceability
            ' check runs only when it exceeds 1.
            Call chkCSDeflection(Prop_no_items, FAIL, strix)
        End If

        ' Puts back the span type switched for the construction block, so the normal-stage and
        ' fire checks use the real continuity.
        If correct_for_concrete_only_depth = True Then
            SpanType = spanType_index_old
        End If

        ' With permanent formwork, no normal-stage or fire checks are made.
        If AnOptions.PermanentFormwork = False Then
            If (anCode = "NORM") Or (anCode = "ALL") Then

                ' For Eurocode, calcLoads at stage 2 rescales the concrete load from wet to dry
                ' density and sets the screed load; for BS5950 it rebuilds the loads with the dry
                ' density.
                conStage = 2
                cp = conStage
                Call calcLoads(cp, Vcd)
                conStage = cp

                If curProject.icode = design_code.BS5950 Then
                    Call calcNSForces(tM, tV, Defi, defA)
                Else
                    ' These locals are passed by position to getPropForces. Go by the values
                    ' assigned (concrete load, reinforcement, deck weight and prop count) rather
                    ' than by their names.
                    Dim _dlc As Single = lLoad.dlc
                    Dim _LOADxGAMMA As Single = lLoad.reinft
                    Dim _gll As Single = lLoad.dld
                    Dim _nospans As Integer = Deck.Prop
                    Dim EffectiveLength As Single
                    Dim ClearSpanNS As Single
                    'calculate EffectiveLength and ClearSpan between ribs
                    Call calcNSLeff(SPAN, SupWidth, typeofdeck, Deck.bearingW, Slab.h, Deck.yp, EffectiveLength, ClearSpanNS)
                    Slab.Leff = EffectiveLength
                    Slab.clearSpan = ClearSpanNS
                    ' The prop reactions are those of equal bays, as in the construction stage.
                    Dim EL As Single = SPAN / (Deck.Prop + 1)
                    Dim sagE As Single = CS.def
                    Dim lambda_a As Single
                    Dim lambda_c As Single
                    'find propping forces
                    Call getPropForces(Prop_no_items, EL, _dlc, _LOADxGAMMA, _gll, _nospans, sagE, lambda_a, lambda_c)
                    CS.defP = lambda_a
                    CS.Vpr = lambda_c
                End If

                Dim dummy As String = ""
                Call MinimumMesh(FAIL, dummy)
                If lError_Code <> 0 Then Exit Sub

                ' For Eurocode this fills rslt_pim.slab_res1 and slab_res2 and the NS shears and
                ' shear spans for both combinations. MinimumTransverseBar, chkShearBond, chkV and
                ' chkPunchShear below read them, so chkBM must come first.
                Call chkBM(FAIL, Ap, dc, ds, dsd, Abpm, db, z, fc, UF, strix, rslt_pim.slab_res1_uls_lc1, rslt_pim.slab_res2_uls_lc2)
                If curProject.icode = design_code.EC3_EC4 Then
                    Dim transverseBar As Single
                    ' The transverse bar area is found for each ultimate combination, and the
                    ' larger of the two is kept.
                    Call MinimumTransverseBar(rslt_pim.slab_res1_uls_lc1, transverseBar)
                    Dim transverseBar2 As Single
                    Call MinimumTransverseBar(rslt_pim.slab_res2_uls_lc2, transverseBar2)
                    transverseBar = Math.Max(transverseBar, transverseBar2)
                    Bar.Area_transv_reinf_concentr_load = transverseBar
                End If
                Call chkShearBond(FAIL, UF, strix)
                Call chkV(FAIL, bR, ds, v, vc, VRc, VRp, UF, strix)
                Call chkPunchShear(ds, W_total, VS, UF, strFailLoad, LoadType, PunchVmax, PunchVdes, shearA, strix)

                ' For Eurocode, NS.def, NS.defA, NS.defD and the prop-removal deflection come from
                ' calcPIMdeflection, which must run before chkNSDeflection and chkDynamics read
                ' them.
                Dim Leff_temp As Single = Slab.Leff
                If curProject.icode = design_code.EC3_EC4 Then
                    Call calcPIMdeflection(Leff_temp)
                End If
                Call chkNSDeflection(FAIL, strix)

                Call chkDynamics(FAIL, frequency, strix)
                ' Fibre reinforcement with the fibre flag set needs fire data. Without any, the
                ' run stops with an error code, FAIL set and Reset called, skipping the fire check
                ' and ufs.MAX.
                If Slab.reinfType = reinforcement_type.rtFibre And FireDataCount = 0 And Fibre.Flag Then
                    lError_Code = &H800407D1
                    lError_Message = "Fire fibre data were not supplied."
                    lError_Source = "Method: Analyse Module: Analysis 1.vb"
                    FAIL = True
                    Reset()
                    Exit Sub
                End If

                ' chkFire reads lLoad.dlc_SuperPonding, which the construction-stage calcLoads
                ' sets. For multiple spans it overwrites the shared SPAN2 with SPAN1.
                Call chkFire(FAIL, FIL1, FIL2, SLW, clearSpan, rslt_pim.slab_res6_fire)
                If lError_Code <> 0 Then GoTo ErrorHandler
            End If
        End If

        ' The governing ratio of the construction, normal, deflection and fire checks.
        ufs.MAX = Math.Max(Math.Max(ufs.cs, ufs.ns), Math.Max(ufs.def, ufs.Fire))

        ' Any error code left by the checks makes the result a failure; otherwise FAIL keeps what
        ' the checks set.
        If lError_Code <> 0 Then GoTo ErrorHandler

        Exit Sub
ErrorHandler:
        FAIL = True
        Exit Sub

    End Sub
    ''' <summary>
    ''' Derives the geometry of one deck pitch and returns ds, the depth from the slab top to the
    ''' deck centroid; Ap is returned as Deck.Ap unchanged. xw is the horizontal run of one web:
    ''' with st 300, wtr 120 and wcr 40 it is 70 mm, and with a 60 mm deep deck the web length Dw is
    ''' about 92.2 mm. Aw counts two webs per pitch, scaled to a metre width by 1000/st. Several
    ''' callers then override Ap and ds for a deep deck.
    ''' </summary>
    Public Sub calcGeomData(ByRef Ap As Single, ByRef Aw As Single, ByRef Dw As Single, ByRef ds As Single, ByRef xw As Single)
        ' for the calculation of the geometry of the tray-rib section
        xw = Math.Abs((Deck.st - Deck.wtr - Deck.wcr) / 2)
        Dw = Math.Sqrt(xw ^ 2 + Deck.h ^ 2)
        Aw = 2 * Dw * Deck.t * 1000 / Deck.st
        Dim awr As Single = Deck.wcr * Deck.t * 1000 / Deck.st
        Dim awrt As Single = Deck.wtr * Deck.t * 1000 / Deck.st
        Ap = Deck.Ap
        Dim ypp As Single = Deck.yp
        ds = Slab.h - ypp
    End Sub
    ''' <summary>
    ''' Builds the loads in lLoad for the stage passed in; inside this method the parameter hides
    ''' the module's conStage. Stage 1 uses the wet density and also fills the ponding and wet-load
    ''' fields. Eurocode stage 2 only rescales the existing concrete load, so a stage 1 call must
    ''' come first. BS5950 stage 2 rebuilds everything with the dry density.
    ''' </summary>
    Public Sub calcLoads(ByRef conStage As Single, ByRef Vcd As Single)
        Dim rhoC As Single

        If conStage = 1 Then
            rhoC = Slab.rhoW ' before the concrete has hardened
        Else
            rhoC = Slab.rhoD
        End If
        Dim reinft As Double
        ' Scaling keeps any ponding or revised load already folded into dlc: with rhoW 2400 and
        ' rhoD 2350, 2.54 kN/m² becomes about 2.49. The screed load is 9.81 × RhoS × hs / 1e6, so
        ' 2000 and 50 give 0.98.
        If conStage = 2 And curProject.icode = design_code.EC3_EC4 Then ' factor included for normal stage and EC4
            lLoad.dlc = lLoad.dlc * Slab.rhoD / Slab.rhoW
            lLoad.dlcD = lLoad.dlc
            lLoad.ssd = 9.81 * Slab.RhoS * Slab.hs / 1000 / 1000
        Else
            Call getReinfMass(reinft)
            If curProject.icode = design_code.BS5950 Then
                ' The BS5950 construction imposed load grows on short spans: a 2 m span gives 4.5
                ' / 2 = 2.25, while 4 m gives 1.125 and the floor of 1.5 applies. Eurocode uses a
                ' fixed 0.75.
                lLoad.ilc = Math.Max(1.5, 4.5 / SPAN)
            Else
                lLoad.ilc = 0.75
            End If
            lLoad.dld = Deck.wt
            lLoad.ssd = 0

            Dim aws As Single = (Deck.st - Deck.wcr + Deck.wtr) / 2 'mean width of the rib
            Dim deck_Ht As Single = Deck.h
            Dim deck_area_m As Single = aws * Deck.h * 1.0F / Deck.st / 1000.0F 'mean area of the ribs per metre, m^2
            ' Concrete depth above the ribs in metres, less Vdove; adding the rib volume per
            ' square metre makes Vcd an equivalent concrete depth. With Slab.h 130, Deck.h 60,
            ' Vdove 0, st 300, wcr 40 and wtr 120: pourdep 0.070, deck_area_m 190 × 60 / 300 /
            ' 1000 = 0.038, so Vcd is 0.108 m.
            Dim pourdep As Single = (Slab.h - deck_Ht) / 1000.0F - Vdove
            Vcd = pourdep + deck_area_m
            ' the dead load due to the concrete, assuming it fills the spaces in between the ribs
            lLoad.dlc = 9.81 * rhoC * Vcd / 1000.0
            lLoad.dlc_no_ponding_unfact = lLoad.dlc ' store it in an easily accessible place
            ' At stage 1 the super-ponding load starts from the plain concrete load; its ponding
            ' term is added further down.
            If conStage = 1 Then lLoad.dlc_SuperPonding = lLoad.dlc
            Slab.Vcd = Vcd
            Dim rib_factor As Single = 1000 / Deck.st
            Dim awt As Single = Slab.h - Deck.h
            ' Gross concrete area per metre width in mm²: the rib part scaled by 1000/st plus the
            ' full-width topping, e.g. 190 × 60 × 1000/300 + 1000 × 70 = 108000.
            Slab.AcGross = aws * Deck.h * rib_factor + 1000 * awt

            ' check first whether the concrete depth on the deck required to generate the specified
            ' deflection exceeds the depth at which the span/deflection limits are the same
            lLoad.cdLnPcrit = 0 : lLoad.cdLPcrit = 0
            lLoad.dlcp = 0
            ' Only BS5950 adds ponding here, and only when cdL is below cdLnP. The limit is the
            ' smallest of Leff × 1000 / cdLnP, cdLAnP and a tenth of the slab depth; a deflection
            ' above it, or any deep deck, adds the ponding load. CS.def of 15 mm at 2400 gives
            ' 9.81 × 2400 × 0.015 / 1.2 / 1000 ≈ 0.29 kN/m².
            If curProject.icode = design_code.BS5950 AndAlso lLoad.cdL < lLoad.cdLnP Then
                Dim cdLnP As Single = lLoad.cdLnP
                Dim cdLAnP As Single = lLoad.cdLAnP
                Dim Lnp_limit As Single = Math.Min(Deck.Leff * 1000 / cdLnP, Math.Min(cdLAnP, Slab.h / 10))
                lLoad.cdLnPcrit = Lnp_limit
                If CS.def > Lnp_limit Or typeofdeck = typeofdeck_index.Deep_Deck Then
                    ' then the allowable deflection in the propped construction stage needs to be increased
                    Dim defi As Single = CS.def / 1000
                    ' 1.2 is the load factor used for the propped construction stage
                    lLoad.dlcp = 9.81 * rhoC * defi / 1.2 / 1000.0
                    lLoad.dlc = lLoad.dlc + lLoad.dlcp
                    lLoad.cdLPcrit = Math.Min(Deck.Leff * 1000 / lLoad.cdL, lLoad.cdLA)
                End If
            End If

            ' At stage 1 the ponding-inclusive load becomes dlcW. The super-ponding load adds a
            ' ponding term from CS.def without the limit test above; chkFire later reads it for
            ' the fire self-weight.
            If conStage = 1 Then
                lLoad.dlcW = lLoad.dlc
                Dim defi As Single = CS.def / 1000
                lLoad.dlcp_SuperPonding = 9.81 * rhoC * defi / 1.2 / 1000.0
                lLoad.dlc_SuperPonding = lLoad.dlc_SuperPonding + lLoad.dlcp_SuperPonding
            Else
                ' Reached only by BS5950 at stage 2, since Eurocode stage 2 takes the first
                ' branch; sets the dry load and the screed load.
                lLoad.dlcD = lLoad.dlc
                lLoad.ssd = 9.81 * Slab.RhoS * Slab.hs / 1000 / 1000
            End If
        End If
    End Sub

    ''' <summary>
    ''' The ponding rule of calcLoads as a standalone function of density and deflection: rho 2400
    ''' and defC 15 mm give a 0.29 kN/m² component, which is added to the plain concrete load to
    ''' form the inclusive load.
    ''' </summary>
    Public Sub calcLoads_ponding(ByVal rho As Double, ByVal defC As Double, ByVal load_concrete_excl_ponding As Double, ByRef load_concrete_incl_ponding As Double, ByRef load_ponding_component As Double)
        ' for the calculation of the additional load due to ponding at construction stage
        Dim defi As Double = defC / 1000.0
        ' 1.2 is the load factor used for the propped construction stage
        load_ponding_component = 9.81 * rho * defi / 1.2 / 1000.0
        load_concrete_incl_ponding = load_ponding_component + load_concrete_excl_ponding
    End Sub

    ''' <summary>
    ''' Acts only at stage 1. It copies the deck's nominal sagging, hogging, shear and web-crushing
    ''' resistances into the CS fields that the construction checks read, so it must run before
    ''' chkBM.
    ''' </summary>
    Public Sub calcResistances()
        If conStage <> 1 Then Exit Sub

        CS.MrP = Deck.MrP ' the nominal resistances as a starting point
        CS.MrN = Deck.MrN
        CS.Vr = Deck.Vr
        CS.Pw = Deck.Pw
    End Sub

    ''' <summary>
    ''' Bending check for the current stage. At stage 1 it compares the construction moments with
    ''' the deck resistances. At stage 2 it finds the composite sagging resistance, by a force
    ''' balance for BS5950 or by two partial interaction runs for Eurocode. Its ratio goes to ufs.aa
    ''' or ufs.ff and raises ufs.cs or ufs.ns. The slab_res arguments are filled only by the
    ''' Eurocode stage 2 branch.
    ''' </summary>
    Public Sub chkBM(ByRef Fail As Boolean, ByRef Ap As Single, ByRef dc As Single, ByRef ds As Single, ByRef dsd As Single, ByRef Abpm As Single, ByRef db As Single, ByRef z As Single, ByRef fc As Single, ByRef UF As Single, ByRef strix As String, ByRef slab_res1 As EC_slab_PIM.pim_results_type, ByRef slab_res2 As EC_slab_PIM.pim_results_type)
        ' to determine whether the section will withstand the hogging and sagging moments it will be subjected to
        Dim Aw, xc, Dw, Fbar, Fconc, Fdeck, MrS, mRDSls, MRcom, xw As Single
        Dim Av As Double
        Dim udlt As Single
        If conStage = 1 Then
            If curProject.icode = design_code.BS5950 Then
                ' BS5950 rescales the nominal resistances by py/pyR; Eurocode divides them by
                ' gamm0.
                MRcom = CS.MrP * Deck.py / Deck.pyR ' the allowable sagging moment in the section
                mRDSls = CS.MrN * Deck.py / Deck.pyR
            Else
                MRcom = CS.MrP / Europsf.gamm0
                mRDSls = CS.MrN / Europsf.gamm0
            End If
            ' calculate the applied moments as a ratio of the allowable moments
            Fconc = CS.Map / MRcom
            ' Spans that differ by more than 0.01 use CS.Man; others use CS.ManW.
            If SpanType = spanType_index.stDOUBLEorCONTINUOUS And (Math.Abs(SPAN1 - SPAN2) > 0.01) Then
                Fbar = CS.Man / mRDSls ' unequal spans
            Else
                Fbar = CS.ManW / mRDSls ' equal spans
            End If
            ufs.aaP = Fconc
            ufs.aaN = Fbar
            ufs.aa = Math.Max(Fconc, Fbar)
            If ufs.cs < ufs.aa Then ufs.cs = ufs.aa
        Else
            ' call a sub to calculate the geom data
            Call calcGeomData(Ap, Aw, Dw, ds, xw)
            ' dsd keeps the depth to the deck centroid, while ds is later turned into the depth of
            ' the combined tension force.
            dsd = ds ' depth to deck steel cross section

            If typeofdeck = typeofdeck_index.Deep_Deck Then
                ' A deep deck takes a fixed effective steel area from its thickness and a centroid
                ' 105 below the slab top, replacing the calcGeomData values.
                Ap = 1333 * Deck.t / 1.21 ' the effective area of steel
                ds = Slab.h - 105
                dsd = ds
            End If

            Abpm = Bar.Apm
            db = Slab.h - Bar.yr '  depth to the bar steel
            If curProject.icode = design_code.BS5950 Then
                ' BS5950 force balance in N per metre width: bars at py/1.05, sheeting at 0.93 py,
                ' concrete at 0.45 fcu over the topping. The bars are capped at 0.7 of the
                ' sheeting force and the concrete at the total tension. When the concrete cannot
                ' take any bar force, the bars drop out and the sheeting is capped at the concrete
                ' force.
                Fbar = Abpm * Bar.py / 1.05 ' tension in the bars
                Fdeck = 0.93 * Ap * Deck.py ' tension in the steel sheeting
                Fconc = 0.45 * Slab.fcu * 1000 * (Slab.h - Deck.h) ' compression in the concrete above the deck
                Fbar = MIN(0.7 * Fdeck, Fbar)
                Fconc = MIN(Fbar + Fdeck, Fconc)
                Fbar = MIN(Fconc - Fdeck, Fbar)
                If Fbar <= 0 Then
                    Fbar = 0
                    Fdeck = MIN(Fconc, Fdeck)
                End If
                Fconc = MIN(Fbar + Fdeck, Fconc)
                ' this is the depth to the tension system allowing for the different yield strengths of the steel
                ds = (Fdeck * ds + Fbar * db) / (Fdeck + Fbar)
                ' Concrete block depth, limited to 0.45 ds; if the limit applies, the concrete
                ' force is reduced in proportion and the tension rebalanced. Continuing the
                ' example, xc = 488250 / 13500 ≈ 36.2 mm, which is below 0.45 × 100.
                xc = Fconc / (0.45 * Slab.fcu * 1000)
                dc = MIN(xc, 0.45 * ds)
                Fconc = Fconc * MIN(dc / xc, 1)
                Fbar = MIN(Fconc - Fdeck, Fbar)
                If Fbar <= 0 Then
                    Fbar = 0
                    Fdeck = MIN(Fconc, Fdeck)
                End If
                ds = (Fdeck * dsd + Fbar * db) / (Fdeck + Fbar)
                ' The lever arm is capped at 0.95 ds. With ds 100 and dc 36.2, z = 81.9 and MrS =
                ' 488250 × 81.9 / 1000 ≈ 39990; NS.MrP becomes about 40.0 after a further division
                ' by 1000.
                z = MIN(ds - dc / 2, 0.95 * ds)
                MrS = Fconc * z / 1000
                Deck.dd = dsd : Deck.ds_M = ds : Deck.db = db : Deck.dc = dc : Deck.z = z : Deck.Fcon = Fconc / 1000 : Deck.Fbar = Fbar / 1000 : Deck.Fdeck = Fdeck / 1000
                NS.MrP = MrS / 1000
                ' ufs.ff divides the applied NS.Map, which the force analysis must already have
                ' set, by this resistance.
                ufs.ff = NS.Map / NS.MrP
            Else
                'Eurocode design option PIM
                Dim intact_length As Double = Double.NaN
                Dim MRcom_array As ArrayList = Nothing
                Dim VRcom_array As ArrayList = Nothing
                Dim sls_deflc_array As ArrayList = Nothing
                Dim EC_slab_use_PIM_results As New lorvara_cls_utils
                ' runPIMethod returns the largest unity factor in its maxUF argument, so
                ' intact_length here, and UFs_ec1 below, hold that factor and not a length. Both
                ' combinations reuse the same output arrays.
                Call runPIMethod(en_load_combination.EC_lc1, slab_res1, intact_length, MRcom_array, VRcom_array, sls_deflc_array, udlt, Av)

                Dim UFs_ec1 As Double = intact_length
                NS.udlT_ec1 = udlt
                ' Design shear and moment are the largest absolute values along the span, so a
                ' negative peak counts as much as a positive one.
                NS.Va1_EC = EC_slab_use_PIM_results.get_maximum_of_arrayList(slab_res1.V_des)
                NS.Va1_EC = Math.Max(Math.Abs(EC_slab_use_PIM_results.get_minimum_of_arrayList(slab_res1.V_des)), Math.Abs(NS.Va1_EC))

                NS.Map1_EC = EC_slab_use_PIM_results.get_maximum_of_arrayList(slab_res1.M_des)
                NS.Map1_EC = Math.Max(Math.Abs(EC_slab_use_PIM_results.get_minimum_of_arrayList(slab_res1.M_des)), Math.Abs(NS.Map1_EC))

                NS.Av1_EC = Av
                ' Shear span for the longitudinal shear check: the shear diagram area over the
                ' peak shear, but not less than a quarter of Leff. For example, 0.75 from the
                ' diagram against Leff 4 gives 1.0.
                NS.Lv1_EC = Math.Max(Math.Abs(NS.Av1_EC / NS.Va1_EC), Slab.Leff / 4)

                ' Plastic neutral axis depth and lever arm, scaled by 1000 for the Deck fields.
                Dim Xpl1_EC As Double = EC_slab_use_PIM_results.get_maximum_of_arrayList(slab_res1.xpl) * 1000.0
                Dim Z1_EC As Double = EC_slab_use_PIM_results.get_maximum_of_arrayList(slab_res1.z) * 1000.0
                Dim Nc1_EC As Double = EC_slab_use_PIM_results.get_maximum_of_arrayList(slab_res1.Ncf)
                'the sagging resistance moment calculated with PIM
                Dim MRcom1_EC As Double = EC_slab_use_PIM_results.get_maximum_of_arrayList(slab_res1.M_plRd)

                'loading combination 2
                Call runPIMethod(en_load_combination.EC_lc2, slab_res2, intact_length, MRcom_array, VRcom_array, sls_deflc_array, udlt, Av)

                Dim UFs_ec2 As Object = intact_length
                NS.udlT_ec2 = udlt
                NS.Va2_EC = EC_slab_use_PIM_results.get_maximum_of_arrayList(slab_res2.V_des)
                NS.Va2_EC = Math.Max(Math.Abs(EC_slab_use_PIM_results.get_minimum_of_arrayList(slab_res2.V_des)), Math.Abs(NS.Va2_EC))

                NS.Map2_EC = EC_slab_use_PIM_results.get_maximum_of_arrayList(slab_res2.M_des)
                NS.Map2_EC = Math.Max(Math.Abs(EC_slab_use_PIM_results.get_minimum_of_arrayList(slab_res2.M_des)), Math.Abs(NS.Map2_EC))

                NS.Av2_EC = Av
                NS.Lv2_EC = Math.Max(Math.Abs(NS.Av2_EC / NS.Va2_EC), Slab.Leff / 4)

                Dim Xpl2_EC As Double = EC_slab_use_PIM_results.get_maximum_of_arrayList(slab_res2.xpl) * 1000.0
                Dim Z2_EC As Double = EC_slab_use_PIM_results.get_maximum_of_arrayList(slab_res2.z) * 1000.0
                Dim Nc2_EC As Double = EC_slab_use_PIM_results.get_maximum_of_arrayList(slab_res2.Ncf)
                Dim MRcom2_EC As Double = EC_slab_use_PIM_results.get_maximum_of_arrayList(slab_res2.M_plRd)

                ' The punching check uses the larger of the two total loads.
                NS.udlT = Math.Max(NS.udlT_ec1, NS.udlT_ec2)

                ' The combination with the larger unity factor sets the reported moment,
                ' resistance and section values; on a tie, combination 2 is taken.
                If UFs_ec1 > UFs_ec2 Then
                    NS.Map = NS.Map1_EC
                    Deck.dc = Xpl1_EC
                    Deck.z = Z1_EC
                    Deck.Fcon = Nc1_EC
                    NS.MrP = MRcom1_EC
                    ufs.ff = UFs_ec1
                Else
                    NS.Map = NS.Map2_EC
                    Deck.dc = Xpl2_EC
                    Deck.z = Z2_EC
                    Deck.Fcon = Nc2_EC
                    NS.MrP = MRcom2_EC
                    ufs.ff = UFs_ec2
                End If
            End If
            If ufs.ns < ufs.ff Then ufs.ns = ufs.ff
        End If
    End Sub

    ''' <summary>
    ''' Moment–shear interaction at a hogging support during construction; skipped at stage 2 and
    ''' for a single unpropped span. BS5950 sums the squared moment and shear ratios, so 0.8 and 0.3
    ''' give 0.73. Eurocode checks the end-support and intermediate-support pairs separately and
    ''' keeps the larger in ufs.dd. The result raises ufs.cs.
    ''' </summary>
    Public Sub chkBMV(ByRef Fail As Boolean, ByRef strix As String)
        If conStage <> 1 Then Exit Sub
        If SpanType = spanType_index.stSINGLE And Deck.Prop = 0 Then Exit Sub

        If curProject.icode = design_code.BS5950 Then
            Dim mRd As Single = CS.MrN * Deck.py / Deck.pyR ' the allowable negative moment in the section
            ' Unequal double spans use the support shear CS.VaM as it stands; otherwise the shear
            ' is taken as half of VaW.
            If SpanType = spanType_index.stDOUBLEorCONTINUOUS And (Math.Abs(SPAN1 - SPAN2) > 0.01) Then
                ufs.dd = (CS.Man / mRd) ^ 2 + (CS.VaM / CS.Vr) ^ 2 ' M & V in hogging region
            Else
                ufs.dd = (CS.ManW / mRd) ^ 2 + (CS.VaW / 2 / CS.Vr) ^ 2 ' M & V in hogging region
            End If
        Else
            ' EC code M-V interaction in hogging moment region, EN1993-1-3
            Dim sectionCheck As New EC_slab_section_check
            Dim Ep As Double
            Dim strOut As String
            Dim fyp, gamm0 As Double
            ' Web geometry in metres: hw is the web height, b the mean half-width of a pitch, sw
            ' the web length and phi the web angle, as in ShearResistance_EC.
            Dim hw As Double = (Deck.h - Deck.t) / 1000
            Dim b As Double = (Deck.st - Deck.wcr + Deck.wtr) / 2 / 1000
            Dim MplRd, MfRd, MRd_hog, MEd1, MEd2 As Double
            Dim nospans As Integer
            Dim phi As Double
            Dim stiffening As SlabTypes.en_EC_metal_sheet_stiffening_at_support
            Dim sw As Double = Math.Sqrt((b - Deck.wtr / 1000) ^ 2 + (Deck.h / 1000 - Deck.t / 1000) ^ 2)
            Dim tp As Double = Deck.t / 1000
            Dim bt, UFunused, UF1, UF2, UFint, VEd1, VEd2 As Double
            Dim leg_length As Double = Deck.st - Deck.wcr
            ' When st − wcr is narrower than wtr, the web's horizontal run is taken as half their
            ' difference.
            If leg_length < Deck.wtr Then
                Dim leg_subset As Double = (Deck.wtr - leg_length) / 2000.0
                phi = Math.Atan((Deck.h / 1000 - Deck.t / 1000) / leg_subset)
            Else
                phi = Math.Atan((Deck.h / 1000 - Deck.t / 1000) / (b - Deck.wtr / 1000))
            End If
            phi = phi * 180 / Math.PI ' in degrees
            gamm0 = Europsf.gamm0
            ' Conversions to SI: py and Em to pascals, and forces and moments from kN to N by
            ' 1000.
            fyp = Deck.py * 1000000
            Ep = Deck.Em * 1000000000.0
            stiffening = SlabTypes.en_EC_metal_sheet_stiffening_at_support.web_without_stiffening
            stiffening = SlabTypes.en_EC_metal_sheet_stiffening_at_support.web_without_stiffening
            bt = Deck.st / 1000
            nospans = (Deck.Prop + 1) * SpanType
            VEd1 = CS.VaMW * 1000
            VEd2 = CS.VAMWMaxIntermShear * 1000
            MEd1 = CS.ManW * 1000
            MEd2 = CS.ManWMaxIntermShear * 1000
            UFunused = Double.NaN
            UF1 = Double.NaN
            UF2 = Double.NaN
            strOut = String.Empty
            MRd_hog = Deck.MrN * 1000
            MfRd = Deck.MfRd * 1000
            MplRd = Deck.MplRd * 1000
            UFint = Double.NaN
            ' The first call checks the end-support pair (VaMW with ManW) and the second the
            ' intermediate pair; UFint is overwritten by the second call.
            sectionCheck.EC_CS_slab_Shear_Moment_Interaction(hw, sw, tp, phi, gamm0, fyp, Ep, stiffening, bt, VEd1, MEd1, MRd_hog, MfRd, MplRd, UFint, UF1, strOut, strix)
            sectionCheck.EC_CS_slab_Shear_Moment_Interaction(hw, sw, tp, phi, gamm0, fyp, Ep, stiffening, bt, VEd2, MEd2, MRd_hog, MfRd, MplRd, UFint, UF2, strOut, strix)
            ufs.dd = Math.Max(UF1, UF2)
            ufs.dd1 = UF1
            ufs.dd2 = UF2
        End If
        If ufs.cs < ufs.dd Then ufs.cs = ufs.dd
    End Sub

    ''' <summary>
    ''' Runs the three serviceability load cases through runPIMethod. It stores the peak
    ''' deflections, multiplied by 1000 to millimetres, and the per-element arrays in NS. It then
    ''' adds the deflection from removing props, using the prop force CS.Vpr found in Analyse. L is
    ''' the span for that prop-removal term. runPIMethod also rewrites Slab.Leff, Slab.clearSpan and
    ''' the stiffness fields on every call.
    ''' </summary>
    Public Sub calcPIMdeflection(ByVal L As Single)
        Dim Av As Double
        Dim rbem, rbev As ArrayList
        Dim no_pim_elements As Integer
        Dim udlT As Single
        Dim rsls_defc As ArrayList
        Dim defq As Double = Double.NaN
        rbem = Nothing
        rbev = Nothing
        rsls_defc = Nothing
        Dim EC_slab_use_PIM_results As New lorvara_cls_utils
        'load case for imposed partitions and occupancy load
        Call runPIMethod(en_load_combination.sls_deflection_imposed_occupancy_partitions, rslt_pim.slab_res3_sls_deflection_imposed_occupancy_partitions, defq, rbem, rbev, rsls_defc, udlT, Av)
        NS.def = EC_slab_use_PIM_results.get_maximum_of_arrayList(rslt_pim.slab_res3_sls_deflection_imposed_occupancy_partitions.deflection) * 1000.0

        'load case for imposed additional loads
        Call runPIMethod(en_load_combination.sls_deflection_imposed_additional_services_screeds_finishes, rslt_pim.slab_res4_sls_deflection_imposed_additional_services_screeds_finishes, defq, rbem, rbev, rsls_defc, udlT, Av)
        NS.defA = EC_slab_use_PIM_results.get_maximum_of_arrayList(rslt_pim.slab_res4_sls_deflection_imposed_additional_services_screeds_finishes.deflection) * 1000.0

        'load case for dynamic
        Call runPIMethod(en_load_combination.sls_deflection_dynamic, rslt_pim.slab_res5_sls_deflection_dynamic, defq, rbem, rbev, rsls_defc, udlT, Av)
        NS.defD = EC_slab_use_PIM_results.get_maximum_of_arrayList(rslt_pim.slab_res5_sls_deflection_dynamic.deflection) * 1000.0

        ' All three arrays are sized from the element count of the occupancy case.
        no_pim_elements = rslt_pim.slab_res3_sls_deflection_imposed_occupancy_partitions.deflection.Count
        ReDim NS.defii(no_pim_elements - 1)
        ReDim NS.defAi(no_pim_elements - 1)
        ReDim NS.defDi(no_pim_elements - 1)
        rslt_pim.slab_res3_sls_deflection_imposed_occupancy_partitions.deflection.CopyTo(NS.defii)
        rslt_pim.slab_res4_sls_deflection_imposed_additional_services_screeds_finishes.deflection.CopyTo(NS.defAi)
        rslt_pim.slab_res5_sls_deflection_dynamic.deflection.CopyTo(NS.defDi)

        ' Prop-removal deflection as a point load on a simple span. One central prop gives P L³ /
        ' 48 E I; two props at thirds give 23 P L³ / 648 E I. With more than two props, NS.defpr
        ' is not set here.
        If Deck.Prop = 0 Then
            NS.defpr = 0.0
        ElseIf Deck.Prop = 1 Then
            NS.defpr = 1 / 48 * CS.Vpr * (L * 1000) ^ 3 / Deck.Em / Deck.Ix_Long
        ElseIf Deck.Prop = 2 Then
            NS.defpr = 23 / 648 * CS.Vpr * (L * 1000) ^ 3 / Deck.Em / Deck.Ix_Long
        End If

        ReDim NS.defPropRem(no_pim_elements - 1)

        'deflection due to the removal of the props along the span
        If Deck.Prop = 0 Then Exit Sub
        ' The prop-removal deflection is spread along the span with the shape of a uniformly
        ' loaded simple beam. defPI at x is x(L³ − 2Lx² + x³)/24, and defuu is its midspan value
        ' 5L⁴/384, both scaled by 1e9. The ratio is therefore 1 at midspan, 57/80 ≈ 0.71 at
        ' quarter span and 0 at the supports.
        Dim defuu As Single = 5 / 384 * Slab.clearSpan * (Slab.clearSpan * 1000) ^ 3
        For i As Integer = 0 To no_pim_elements - 1
            Dim pim_displacement As Single = CSng(rslt_pim.slab_res3_sls_deflection_imposed_occupancy_partitions.element_centroid_from_origin(i))
            Dim defPI As Single = -1 / 24 * (2 * Slab.clearSpan * pim_displacement ^ 3 - pim_displacement ^ 4 - Slab.clearSpan ^ 3 * pim_displacement) * 1000000000.0
            NS.defPropRem(i) = defPI / defuu * NS.defpr
        Next
    End Sub

    Public Sub chkCSDeflection(ByVal nospans As Integer, ByRef Fail As Boolean, ByRef strix As String)
        ' checks the deflection of the deck at the construction stage and, for continuous decks,
        ' the interaction at the internal support under serviceability loads
        ' ufs.def is shared by all deflection and frequency checks and keeps only the largest
        ' ratio.
        Dim efc As Single

        Select Case curProject.icode
            Case design_code.BS5950
                ' The BS5950 limit is the smaller of span/cdL and the absolute cdLA: Leff 3 m, cdL
                ' 180 and cdLA 20 give 16.7 mm.
                efc = Math.Min(Deck.Leff * 1000 / lLoad.cdL, lLoad.cdLA)
            Case design_code.EC3_EC4
                ' Without ponding, the tighter no-ponding terms and a tenth of the slab depth
                ' apply. With ponding, the ordinary terms apply and the no-ponding limit is still
                ' recorded.
                Dim pondingFlag As Boolean = AnOptions.isPondingApplied
                If pondingFlag = False Then
                    'UK NA reduced definition of limiting deflection terms
                    efc = Math.Min(Slab.h / 10, Math.Min(Deck.Leff * 1000 / lLoad.cdLnP, lLoad.cdLAnP))
                    lLoad.cdLnPcrit = efc
                ElseIf pondingFlag Then
                    efc = Math.Min(Deck.Leff * 1000 / lLoad.cdL, lLoad.cdLA)
                    lLoad.cdLPcrit = efc
                    lLoad.cdLnPcrit = Math.Min(Slab.h / 10, Math.Min(Deck.Leff * 1000 / lLoad.cdLnP, lLoad.cdLAnP))
                End If
        End Select

        ' 12 mm against a 16.7 mm limit gives 0.72.
        ufs.ii = CS.def / efc
        If ufs.ii > ufs.def Then ufs.def = ufs.ii   ' this is the basic check made on deflections
        ' Only multi-bay decks check the internal support under serviceability forces; otherwise
        ' the three ratios are zeroed.
        If nospans > 1 Then
            ' check the continuous deck at the internal support
            Dim sectionCheck As New EC_slab_section_check
            Dim vabm As Double
            Dim VRD As Double
            Dim nsls As Double
            Dim vstr As Double
            Dim MRCom As Double = Deck.MrN
            Dim nwr As Double = Deck.Pw
            nsls = CS.ManSLS
            vabm = CS.VaSLSMaxHog
            vstr = CS.ManSLSMaxReact
            VRD = CS.VaSLS
            Dim UFi2 As Double = Double.NaN
            Dim UFi21 As Double = Double.NaN
            Dim UFi22 As Double = Double.NaN
            sectionCheck.EC_SLS_slab_interaction_at_internal_support(nsls, vabm, vstr, VRD, MRCom, nwr, UFi2, UFi21, UFi22, strix)
            ufs.i2 = UFi2
            ufs.i21 = UFi21
            ufs.i22 = UFi22
        Else
            ufs.i2 = 0.0
            ufs.i21 = 0.0
            ufs.i22 = 0.0
        End If
    End Sub
    ''' <summary>
    ''' The frequency is 18 over the square root of the dynamic deflection NS.defD in mm, so 4 mm
    ''' gives 9 Hz. ufs.ll divides lLoad.NFL by it (5 against 9 gives 0.56) and may raise the
    ''' deflection maximum ufs.def. NS.defD must be set first.
    ''' </summary>
    Public Sub chkDynamics(ByRef Fail As Boolean, ByRef frequency As Single, ByRef strix As String)
        ' natural frequency from the dynamic deflection
        Slab.Frequency = 18.0 / Math.Sqrt(NS.defD)
        Dim ufs_ll As Single = lLoad.NFL / Slab.Frequency
        ufs.ll = ufs_ll
        If ufs.ll > ufs.def Then ufs.def = ufs.ll   ' update the deflection to the largest
    End Sub

    ''' <summary>
    ''' Fire check. It finds the fire design moment, the fire resistances from FireShallow, Fire225,
    ''' Fire210 or ABF, and the ratio ufs.mm, then raises ufs.Fire. With bars it may make a second
    ''' pass with F2c or F3c adjusted; with fibre it combines sagging, hogging and bond ratios. It
    ''' sets FAIL to False at the start, writes Fire fields, FIL, SLW and clearSpan, and for
    ''' multiple spans overwrites the shared SPAN2 with SPAN1.
    ''' </summary>
    Public Sub chkFire(ByRef Fail As Boolean, ByRef FIL1 As Single, ByRef FIL2 As Single, ByRef SLW As Single, ByRef clearSpan As Single, ByRef slab_res3 As EC_slab_PIM.pim_results_type)
        Dim barYr, barDia, wtr, MsagD, slabType As Single
        Dim iCount As Integer
        Dim deckName As String
        Dim deckH, EnvDF As Single
        Dim fd As String
        Dim barDiaD, barpsf As Single
        Dim medianCorrectionA As Single
        Dim prd, EffectiveLength, meshATr, meshpy As Single
        Dim MaacE As Single
        Dim MrcE As Single
        Dim iter As Integer = 1
        Fail = False
        Out_fibre = False
        If SpanType = spanType_index.stMULTIPLE Then SPAN2 = SPAN1
        ' clearSpan is in metres and SupWidth in mm. The fire spans below are in mm with at least
        ' 150 deducted, so a 3.0 m span on a 100 mm support gives 2850.
        clearSpan = SPAN - SupWidth / 1000
        ' adjust support widths if < 150
        If SupWidth < 150 Then
            Fire.Span1 = SPAN1 * 1000 - 150
            Fire.Span2 = SPAN2 * 1000 - 150
        Else
            Fire.Span1 = SPAN1 * 1000 - SupWidth
            Fire.Span2 = SPAN2 * 1000 - SupWidth
        End If

        ' total lengths of all spans required for the fibre analysis
        If SpanType = spanType_index.stDOUBLEorCONTINUOUS Or SpanType = spanType_index.stMULTIPLE Then
            If Slab.reinfType = reinforcement_type.rtFibre And Fibre.Flag = True Then
                Fire.Span1 = MAX(SPAN1, SPAN2) * 1000 - SupWidth
                Fire.Span2 = MIN(SPAN1, SPAN2) * 1000 - SupWidth
            End If
            Fire.FibreSpan = Fire.Span1 + Fire.Span2
        ElseIf SpanType = spanType_index.stSINGLE Then
            Fire.FibreSpan = Fire.Span1
        End If
        Dim firePrd As Single
        Dim pf As String
        Dim effectiveSpanCase1, hslab, tDeck, rflg, hqd, st, wcr, ufs_MrAa, fire_load_bm, F2c, F3c As Single
        Dim udlT As Double
        Dim rel_slab_moment_array As ArrayList
        Dim slab_use_PIM_results As lorvara_cls_utils
        Dim fMax, fM16, fM8M12, fM2C, fM2B As Single

        ' Deep decks build Leff from the clear span and bearing widths according to conType;
        ' shallow decks deduct the support width, up to 0.15 m, from SPAN. Fire.Leff is capped at
        ' SPAN.
        If typeofdeck = typeofdeck_index.Deep_Deck Then
            If conType = 2 Then
                EffectiveLength = clearSpan + (SupWidth + Deck.bearingW) / 2 / 1000
            Else
                EffectiveLength = clearSpan + Deck.bearingW / 1000
            End If
        Else
            EffectiveLength = SPAN - MIN(SupWidth / 1000, 0.15)
        End If
        Fire.Leff = Math.Min(EffectiveLength, SPAN)
        EffectiveLength = Fire.Leff
        Fire.clearSpan = clearSpan
        ' medianCorrectionA of 2 makes the bar resistance below combine sagging and hogging. Deep
        ' decks choose it by conType, method 2 by span type, and anything else takes 1.
        If typeofdeck = typeofdeck_index.Deep_Deck Then
            If conType = 1 Then
                medianCorrectionA = 1
            Else
                medianCorrectionA = 2
            End If
        ElseIf Fire.Meth = 2 Then
            If SpanType = spanType_index.stSINGLE Then
                medianCorrectionA = 1
            ElseIf SpanType = spanType_index.stDOUBLEorCONTINUOUS Then
                medianCorrectionA = 2
            ElseIf SpanType = spanType_index.stMULTIPLE Then
                medianCorrectionA = 2
            End If
        Else
            medianCorrectionA = 1
        End If

        Fire.ilo = lLoad.ilo
        Fire.ilp = lLoad.ilp
        If curProject.icode = design_code.BS5950 Then
            'BS5950 loads for the fire condition
            FIL1 = UKpsf.Fire * Fire.Pro * lLoad.ilo
            FIL2 = (1 - Fire.Pro) * lLoad.ilo + lLoad.ilp
            FIL = FIL1 + FIL2
            SLW = lLoad.dld + lLoad.dlc_SuperPonding + lLoad.reinft + lLoad.scs + lLoad.sfi + lLoad.ssd
            'Design load for fire condition
            fire_load_bm = FIL + SLW
            ' The simple wL²/8 moment is used only when there are no additional loads.
            If NUMALL = 0 And NUMALR = 0 Then
                Fire.Ma = fire_load_bm * EffectiveLength ^ 2 / 8.0
            End If
        Else
            rel_slab_moment_array = New ArrayList
            slab_use_PIM_results = New lorvara_cls_utils
            ' The fibre analysis reads the fire load as Fire.SLW + FIL, with the imposed loads
            ' taken at psi1 as in the fire combination.
            FIL1 = Europsf.psi1 * Fire.Pro * lLoad.ilo
            FIL2 = Europsf.psi1 * ((1 - Fire.Pro) * lLoad.ilo + lLoad.ilp)
            FIL = FIL1 + FIL2
            SLW = lLoad.dld + lLoad.dlc_SuperPonding + lLoad.reinft + lLoad.scs + lLoad.sfi + lLoad.ssd
            Fire.SLW = SLW
            Fire.FIL1 = FIL1
            Fire.FIL2 = FIL2
            ' The same ArrayList and udlT are passed for several outputs; only slab_res3 and
            ' Fire.Ma are taken from this run.
            Call runPIMethod(SlabTypes.en_load_combination.fire, slab_res3, udlT, rel_slab_moment_array, rel_slab_moment_array, rel_slab_moment_array, udlT, udlT)
            Fire.Ma = slab_use_PIM_results.get_maximum_of_arrayList(slab_res3.M_des)
        End If
        ' F2c and F3c start at 0.5. The loop runs once, and at most once more with one of them
        ' adjusted.
        F2c = 0.5
        F3c = 0.5
        iCount = 1
        'Iteration for design of reinforcement for fire condition
        Do
            ' Resistances are computed only above 30 minutes or for fibre. EnvDF 3, used for
            ' method 2, takes partly fixed strengths; EnvDF 1 takes factored material strengths.
            If Fire.prd > 30 Or Slab.reinfType = reinforcement_type.rtFibre Then
                If Fire.Meth = 2 Then
                    EnvDF = 3
                Else
                    EnvDF = 1
                End If
                If curProject.icode = design_code.BS5950 Then
                    If EnvDF = 1 Then
                        barpsf = 0.67 * Slab.fcu
                        barpy = Bar.py
                        meshpy = Mesh.py
                    Else
                        barpsf = 26.8
                        barpy = Bar.py
                        meshpy = 600
                    End If
                ElseIf EnvDF = 1 Then
                    barpsf = 0.85 * Slab.fck / Europsf.gamc
                    barpy = Bar.py / Europsf.gams
                    meshpy = Mesh.py
                Else
                    barpsf = 23.45
                    barpy = 600
                    meshpy = 600
                End If
                If typeofdeck = typeofdeck_index.Shallow_Deck Then
                    deckName = Deck.Name
                    deckH = Deck.h
                    st = Deck.st
                    wtr = Deck.wtr
                    wcr = Deck.wcr
                    ' rflg is the gap st − wcr, and fd is "A" when crown and trough widths
                    ' together exceed the pitch, else "B". Both go to FireShallow, with the deck
                    ' strength capped at 350.
                    rflg = st - wcr
                    If Deck.wcr + Deck.wtr > Deck.st Then
                        fd = "A"
                    Else
                        fd = "B"
                    End If
                    tDeck = Deck.t
                    prd = Fire.prd
                    slabType = Slab.type
                    hslab = Slab.h
                    meshATr = Mesh.A
                    cover = Mesh.cover
                    barDia = Bar.dia
                    barpos = Bar.yr
                    deckpy = MIN(350, Deck.py)

                    If Deck.Prop = 0 Then
                        pf = "n"
                    Else
                        pf = "y"
                    End If
                    ' Fibre-only slabs use ABF alone; fibre with bars runs ABF and then
                    ' FireShallow for the bar resistance. An error code from any call ends the
                    ' check.
                    If Slab.reinfType = reinforcement_type.rtFibre And Bar.dia = 0 Then
                        Call ABF(Fail)
                        If lError_Code <> 0 Then Exit Sub
                    ElseIf Slab.reinfType = reinforcement_type.rtFibre And Bar.dia <> 0 Then
                        Call ABF(Fail)
                        If lError_Code <> 0 Then Exit Sub
                        Call FireShallow(deckName, deckH, st, wtr, wcr, rflg, fd, tDeck, prd, slabType, hslab, meshATr, cover, barDia, barpos, barpy, meshpy, barpsf, deckpy, pf, EnvDF, MrcE, MaacE, F2c, F3c, iter)
                        If lError_Code <> 0 Then Exit Sub
                    Else
                        Call FireShallow(deckName, deckH, st, wtr, wcr, rflg, fd, tDeck, prd, slabType, hslab, meshATr, cover, barDia, barpos, barpy, meshpy, barpsf, deckpy, pf, EnvDF, MrcE, MaacE, F2c, F3c, iter)
                        If lError_Code <> 0 Then Exit Sub
                    End If
                Else
                    slabType = Slab.type
                    firePrd = Fire.prd
                    meshATr = Mesh.A
                    barDiaD = Bar.dia
                    barYr = Bar.yr
                    cover = Mesh.cover
                    hslab = Slab.h
                    Dim DeckHT As Single = Deck.h
                    ' Deep decks are handled only for depths 225 and 210; other depths leave MrcE
                    ' and MaacE unchanged.
                    If DeckHT = 225 Then
                        Call Fire225(barpsf, hslab, barpy, meshpy, slabType, firePrd, meshATr, barDiaD, barYr, cover, MrcE, MaacE)
                    ElseIf DeckHT = 210 Then
                        Call Fire210(barpsf, hslab, barpy, meshpy, slabType, firePrd, meshATr, barDiaD, barYr, cover, MrcE, MaacE)
                    End If
                End If
            End If
            ' Bar resistance part, skipped for fibre-only slabs.
            If Slab.reinfType <> reinforcement_type.rtFibre Or (Slab.reinfType = reinforcement_type.rtFibre And Bar.dia <> 0) Then
                'Ultimate resistance moment of slab in fire condition
                If Fire.prd > 30 Then
                    If medianCorrectionA = 1 Then
                        Fire.Mr = MrcE
                    Else
                        ' For continuity, the resistance is the larger root of 16 Mr² − 16 a Mr +
                        ' Mh² = 0 with a = Ms + Mh/2. Ms 10 and Mh 8 give a = 14 and Mr ≈ 13.7.
                        Fire.Mr = (16 * (MrcE + MaacE / 2) + Math.Sqrt(256 * (MrcE + MaacE / 2) ^ 2 - 64 * MaacE * MaacE)) / 32.0
                    End If
                    Fire.Msag = MrcE
                    Fire.Mhog = MaacE
                ElseIf Fire.prd = 30 Then
                    Fire.Ma = 0
                    Fire.Mr = 1
                End If

                ufs_MrAa = Fire.Ma / Fire.Mr
                ' With fibre, the bar ratio is held in Fire.UFbar for comparison with the fibre
                ' result; otherwise it is the fire ratio.
                If Slab.reinfType = reinforcement_type.rtFibre And Fibre.Flag = True Then
                    Fire.UFbar = ufs_MrAa
                Else
                    ufs.mm = ufs_MrAa
                End If

                ' uplift calculation - trapezoidal deck only
                Fire.upLift = -99
                If typeofdeck = typeofdeck_index.Shallow_Deck And SpanType = spanType_index.stDOUBLEorCONTINUOUS And Fire.Meth = 2 Then
                    If (Math.Abs(SPAN1 - SPAN2) < 0.01) Then
                        Fire.upLift = -1
                    Else
                        hqd = FIL + SLW
                        effectiveSpanCase1 = MIN(SPAN1, SPAN2)
                        MsagD = hqd * effectiveSpanCase1 ^ 2 / 2.0
                        Fire.upLift = (MaacE - MsagD) / effectiveSpanCase1
                        Fire.upLift = MAX(0, Fire.upLift)
                    End If
                End If
            End If

            ' fibre reinforcement
            If Slab.reinfType = reinforcement_type.rtFibre And Fibre.Flag = True Then
                Fire.upLift = -99
                If Pass = False Then
                    If SagFail = True Then
                        Fire.UF1 = Fire.Adj_mom(Max_Stat) / Min_mom
                        If Fire.UF1 < 1.01 Then Fire.UF1 = 1.01
                    Else
                        Fire.UF1 = Fire.Adj_mom(Max_Stat) / Min_mom
                    End If

                    If HogFail = True Then
                        Fire.UF2 = Fire.Adj_mom(segS) / Max_mom
                        If Fire.UF2 < 1.01 Then
                            Fire.UF2 = 1.01
                            If Fire.Adj_mom(segS) < Max_mom Then
                                Fire.Adj_mom(segS) = 1.01 * Max_mom
                            End If
                        End If
                    Else
                        Fire.UF2 = Fire.Adj_mom(segS) / Max_mom
                    End If
                    If SagFail = True Then
                        Fire.UF_bond = Fire.FBond(Bond_Stat) / FBond_Lim
                    Else
                        Fire.UF_bond = Fire.FBond(Bond_Stat) / FBond_Lim
                    End If

                    If (numAD <> 0) Or (numPtL <> 0) Then
                        ufs_MrAa = MAX(MAX(Fire.UF1, Fire.UF2), Fire.UF_bond)
                    Else
                        ufs_MrAa = MAX(Fire.UF1, Fire.UF2)
                    End If

                ElseIf SpanType = spanType_index.stSINGLE Then
                    Fire.UF1 = Fire.Adj_mom(segS) / Min_mom
                    Fire.UF_bond = Fire.FBond(Bond_Stat) / FBond_Lim
                    If (numAD <> 0) Or (numPtL <> 0) Then
                        ufs_MrAa = MAX(Fire.UF1, Fire.UF_bond)
                    Else
                        ufs_MrAa = Fire.UF1
                    End If
                Else
                    'sagging moment
                    Fire.UF1 = Fire.Adj_mom(Max_Stat) / Min_mom
                    'hogging moment
                    Fire.UF2 = Fire.Adj_mom(segS) / Max_mom
                    'bond
                    Fire.UF_bond = Fire.FBond(Bond_Stat) / FBond_Lim

                    If (numAD <> 0) Or (numPtL <> 0) Then
                        ufs_MrAa = MAX(MAX(Fire.UF1, Fire.UF2), Fire.UF_bond)
                    Else
                        ufs_MrAa = MAX(Fire.UF1, Fire.UF2)
                    End If
                End If
                FibreBondUnityFactor = Fire.UF_bond
                ' Fibre-only slabs report the fibre ratio directly and set Out_fibre; with bars,
                ' the fibre ratio goes to Fire.UFfib.
                If Bar.dia = 0 Then
                    ufs.mm = ufs_MrAa
                    Out_fibre = True
                Else
                    Fire.UFfib = ufs_MrAa
                End If
            End If

            ' combined bar and fibre reinforcement
            If Slab.reinfType = reinforcement_type.rtFibre And Bar.dia <> 0 And Fibre.Flag = True Then
                ufs.mm = MIN(Fire.UFfib, Fire.UFbar)
                If ufs.mm <> Fire.UFbar Then
                    Out_fibre = True
                End If
            End If
            ' ufs.Fire only grows here, so across the two passes the larger ratio is kept.
            ufs.Fire = MAX(ufs.mm, ufs.Fire)
            fM8M12 = Fire.Mr
            fM2C = MaacE
            fM2B = MrcE
            fM16 = 9 * fM8M12 / 16
            ' iter is 1 only on the first pass, so the second pass leaves here. If Mr exceeds the
            ' hogging resistance, F2c becomes max(0.7, MaacE/Mr) − 0.4. Otherwise, and only when
            ' 9Mr/16 exceeds MrcE, F3c becomes max(0.7, MrcE/(9Mr/16)) − 0.4. A ratio of 0.5 gives
            ' 0.3.
            If iter <> 1 Then Exit Do
            If Fire.Mr > MaacE Then
                fMax = MAX(0.7, fM2C / fM8M12)
                F2c = fMax - 0.4
                iter = iCount + 1
            Else
                If Not (9 * Fire.Mr / 16 > MrcE) Then Exit Do
                fMax = MAX(0.7, fM2B / fM16)
                F3c = fMax - 0.4
                iter = iCount + 1
            End If
            iCount = iCount + 1
        Loop
    End Sub

    Public Sub chkNSDeflection(ByRef Fail As Boolean, ByRef strix As String)
        ' checks the deflection, rebar is ignored
        Dim efc As Single = Math.Min(SPAN * 1000 / lLoad.idL, lLoad.idLA)
        ufs.jj = NS.def / efc
        If ufs.jj > ufs.def Then ufs.def = ufs.jj

        efc = Math.Min(SPAN * 1000 / lLoad.tdL, lLoad.tdLA)
        ' The total check adds the prop-removal, additional-load and imposed deflections against
        ' the tdL/tdLA limit.
        ufs.kk = (NS.defpr + NS.defA + NS.def) / efc

        If ufs.kk > ufs.def Then ufs.def = ufs.kk   ' this is the total load case
    End Sub
    ''' <summary>
    ''' Builds the load segments for one combination, loads an EC_slab_PIM object with the section
    ''' data and runs lorvara_Partial_Interaction_Method. It also writes Slab.Leff, Slab.clearSpan,
    ''' Slab.Ixu and Ixc, and the mean, dynamic and long-term second moments that other code reads
    ''' afterwards. Only the ultimate and fire combinations carry the additional loads. Inside this
    ''' method, ufs is the ArrayList parameter, not the module's ratio record.
    ''' </summary>
    Public Sub runPIMethod(ByVal LC As en_load_combination, ByRef slab_res As EC_slab_PIM.pim_results_type, ByRef maxUF As Double, ByRef bem As ArrayList, ByRef bev As ArrayList, ByRef ufs As ArrayList, ByRef total_udl As Single, ByRef Av As Double)
        Dim ClearSpan, Rc, udlPc, udlP, udlPw, calculate_unfactored_loading As Single
        Dim Ix, Ixc, Ixc_dbl, Ixc_long, Ix_dbl, Ix_long, Ixu, Ixu_dbl, Ixu_long, distance_for_the_intact_length As Double
        Dim Leff As Single
        Dim trib_wdth As Double
        Dim LoadSegments() As EC_slab_PIM.pim_point_indx = Nothing
        Dim pim_udl(), pim_pld() As Single
        Dim no_pim_elements, no_pim_pts As Integer
        Dim udlOther, LLc As Single
        Dim pim_seg_array() As EC_slab_PIM.pim_point_indx = Nothing

        'the number of pim load segments
        no_pim_pts = 0
        ' There is one segment for the overall UDL, plus, for the ultimate and fire combinations,
        ' one per patch load (NUMALL) and per across-span load (NUMALR). Each segment has a start
        ' point and an end point.
        Select Case LC
            Case en_load_combination.EC_lc1, en_load_combination.EC_lc2, en_load_combination.fire
                no_pim_pts = 1 + NUMALL + NUMALR
            Case en_load_combination.sls_deflection_imposed_occupancy_partitions, en_load_combination.sls_deflection_dynamic
                no_pim_pts = 1
            Case Else
                no_pim_pts = 1
        End Select
        no_pim_elements = 2
        Dim condition_reinstatement As Single
        Dim pim_object_use_for_slab As EC_slab_PIM
        Dim adjacent_udl_value As Single
        For i_pt As Integer = 0 To no_pim_pts - 1
            ReDim Preserve pim_seg_array(i_pt)
            ReDim Preserve pim_seg_array(i_pt).pt(no_pim_elements - 1)
        Next
        Call GetFactoredLoad_UDL(LC, udlP, udlPc, udlPw, LLc, condition_reinstatement, calculate_unfactored_loading, adjacent_udl_value, udlOther)
        ' Sum of every load part from GetFactoredLoad_UDL. The fire total is stored first; the
        ' serviceability cases below then replace the sum with their own subset.
        total_udl = udlP + udlPc + udlOther + udlPw + calculate_unfactored_loading + LLc + condition_reinstatement + adjacent_udl_value
        If LC = en_load_combination.fire Then
            'store fire udl case
            Fire.total_UDL = total_udl
        End If
        Rc = 0.1
        Select Case LC
            Case en_load_combination.sls_deflection_imposed_occupancy_partitions
                total_udl = udlPw + calculate_unfactored_loading
            Case en_load_combination.sls_deflection_imposed_additional_services_screeds_finishes
                total_udl = LLc + adjacent_udl_value + condition_reinstatement
            Case en_load_combination.sls_deflection_dynamic
                ' The dynamic case takes Rc = 0.1 of udlPw plus the unfactored loading, and the
                ' other parts in full: 3.0 and 4.0 give 0.3 + 4.0 = 4.3.
                total_udl = Rc * (udlPw + calculate_unfactored_loading) + udlP + udlPc + udlOther + condition_reinstatement + LLc + adjacent_udl_value
        End Select
        ' The loops below read these arrays from index 1, matching the load tables.
        ReDim pim_udl(NUMALL)
        ReDim pim_pld(NUMALR)
        If LC = en_load_combination.EC_lc1 Or LC = en_load_combination.EC_lc2 Or LC = en_load_combination.fire Then
            Call getFactoredLoadEC_Additional(LC, pim_udl, pim_pld)
        End If
        Call calcNSLeff(SPAN, SupWidth, typeofdeck, Deck.bearingW, Slab.h, Deck.yp, Leff, ClearSpan)
        Slab.Leff = Leff
        Slab.clearSpan = ClearSpan

        distance_for_the_intact_length = Double.NaN
        Select Case LC
            Case en_load_combination.fire
                distance_for_the_intact_length = Fire.Leff
            Case Else
                distance_for_the_intact_length = Slab.Leff
        End Select

        ' Segments are measured over the intact length, so positions given from the span start are
        ' shifted by half the difference between SPAN and that length, then clamped at 0. With
        ' SPAN 4.0 and a length of 3.85 the shift is 0.075, so a load starting at 1000 mm starts
        ' at 0.925 m.
        trib_wdth = (SPAN - distance_for_the_intact_length) / 2.0
        pim_seg_array(0).pt(0).coord = 0
        pim_seg_array(0).pt(0).type = EC_slab_PIM.pim_pttype.ptStart
        pim_seg_array(0).pt(0).load_value = total_udl
        pim_seg_array(0).pt(1).coord = distance_for_the_intact_length
        pim_seg_array(0).pt(1).type = EC_slab_PIM.pim_pttype.ptEnd
        pim_seg_array(0).pt(1).load_value = total_udl
        pim_seg_array(0).loading_width = 1.0
        pim_seg_array(0).perpendicular = False
        pim_seg_array(0).load_type = EC_slab_PIM.en_load_type.full_UDL

        If LC = en_load_combination.EC_lc1 Or LC = en_load_combination.EC_lc2 Or LC = en_load_combination.fire Then
            Dim ul_counter As Integer = 0
            Dim ulc_counter As Integer = 0

            For j As Integer = 1 To NUMALL
                ul_counter += 1
                ulc_counter += 1
                ' Patch loads run along the span from column 4 to column 5 in mm, with column 2 as
                ' their loaded width.
                pim_seg_array(ulc_counter).pt(0).coord = Math.Max(lLoad.all(ul_counter, 4) / 1000 - trib_wdth, 0)
                pim_seg_array(ulc_counter).pt(0).type = EC_slab_PIM.pim_pttype.ptStart
                pim_seg_array(ulc_counter).pt(0).load_value = pim_udl(ul_counter)
                pim_seg_array(ulc_counter).pt(1).coord = Math.Max(lLoad.all(ul_counter, 5) / 1000 - trib_wdth, 0)
                pim_seg_array(ulc_counter).pt(1).type = EC_slab_PIM.pim_pttype.ptEnd
                pim_seg_array(ulc_counter).pt(1).load_value = pim_udl(ul_counter)
                pim_seg_array(ulc_counter).loading_width = lLoad.all(ul_counter, 2) / 1000
                ' The same slab-edge limit as Slab_Width_limit_Side1/2 below: the slab is wide.
                pim_seg_array(ulc_counter).WidthLimitSlabEdge = 100000
                pim_seg_array(ulc_counter).perpendicular = False
                pim_seg_array(ulc_counter).load_type = EC_slab_PIM.en_load_type.line_load
            Next

            Dim alrc_counter As Integer = 0

            For j As Integer = 1 To NUMALR
                alrc_counter += 1
                ulc_counter += 1
                ' Across-span loads are centred on column 4 with width column 2, set perpendicular
                ' to the span, with a loading width of 1 m.
                pim_seg_array(ulc_counter).pt(0).coord = Math.Max((lLoad.ALR(alrc_counter, 4) - lLoad.ALR(alrc_counter, 2) / 2) / 1000 - trib_wdth, 0)
                pim_seg_array(ulc_counter).pt(0).type = EC_slab_PIM.pim_pttype.ptStart
                pim_seg_array(ulc_counter).pt(0).load_value = pim_pld(alrc_counter)
                pim_seg_array(ulc_counter).pt(1).coord = Math.Max((lLoad.ALR(alrc_counter, 4) + lLoad.ALR(alrc_counter, 2) / 2) / 1000 - trib_wdth, 0)
                pim_seg_array(ulc_counter).pt(1).type = EC_slab_PIM.pim_pttype.ptEnd
                pim_seg_array(ulc_counter).pt(1).load_value = pim_pld(alrc_counter)
                pim_seg_array(ulc_counter).loading_width = 1.0
                pim_seg_array(ulc_counter).perpendicular = True
                pim_seg_array(ulc_counter).load_type = EC_slab_PIM.en_load_type.line_load
            Next

        End If
        LoadSegments = pim_seg_array

        'second moments of area: uncracked, cracked and their mean for each stiffness type
        Call ElasPro(Ixu, Ixc, 1)
        Slab.Ixu = Ixu
        Slab.Ixc = Ixc
        If typeofdeck = typeofdeck_index.Deep_Deck Then
            Ix = Ixc
        Else
            Ix = (Ixu + Ixc) / 2.0
        End If
        Deck.Ix_mean = Ix
        Slab.Ix_mean = Ix
        Call ElasPro(Ixu_dbl, Ixc_dbl, 2)
        Ix_dbl = Ixc_dbl
        Deck.Ix_dyn = Ix_dbl
        Call ElasPro(Ixu_long, Ixc_long, 3)
        If typeofdeck = typeofdeck_index.Deep_Deck Then
            Ix_long = Ixc_long
        Else
            Ix_long = (Ixu_long + Ixc_long) / 2.0
        End If
        Deck.Ix_Long = Ix_long

        pim_object_use_for_slab = New EC_slab_PIM
        pim_object_use_for_slab.LoadSegments = LoadSegments

        ' Lengths go in as metres, areas from mm² by 1e6 and strengths scaled by 1000; fcd is fck
        ' over gamc.
        pim_object_use_for_slab.slab_span = distance_for_the_intact_length
        pim_object_use_for_slab.depth_of_concrete_above_ribs = (Slab.h - Deck.h) / 1000
        pim_object_use_for_slab.Ap_profile_gross_area = Deck.Ap / 1000000
        pim_object_use_for_slab.fypd = Deck.py * 1000
        pim_object_use_for_slab.Abar_bar_reinf_area = 0
        pim_object_use_for_slab.fybar = Bar.py * 1000
        pim_object_use_for_slab.tau_uRd = Deck.tau * 1000
        pim_object_use_for_slab.fcd = Slab.fck * 1000 / Europsf.gamc
        pim_object_use_for_slab.Ape_effective_area_of_steel_sect = Deck.Ape / 1000000
        pim_object_use_for_slab.depth_of_deck = Deck.h / 1000
        pim_object_use_for_slab.deck_ENA_dist_from_bottom_of_deck = Deck.yp / 1000
        pim_object_use_for_slab.deck_PNA_dist_from_bottom_of_deck = Deck.PNA / 1000
        pim_object_use_for_slab.depth_of_finishes = Slab.hs / 1000
        pim_object_use_for_slab.Mpa_design_plastic_resist_moment_eff_sect = Deck.MrP
        ' The slab is treated as unbounded sideways; the patch loads use the same 100000 edge
        ' limit.
        pim_object_use_for_slab.Slab_Width_limit_Side1 = 100000
        pim_object_use_for_slab.Slab_Width_limit_Side2 = 100000
        pim_object_use_for_slab.sheet_thickness = Deck.t / 1000
        If Stud.Use = True Then
            pim_object_use_for_slab.num_of_studs = Stud.No
        Else
            pim_object_use_for_slab.num_of_studs = 0
        End If
        ' Studs are placed 1.65 diameters from the sheet end.
        pim_object_use_for_slab.dist_of_studs_from_end_of_sheeting = 1.65 * Stud.dia / 1000.0
        pim_object_use_for_slab.dia_of_studs = Stud.dia / 1000
        pim_object_use_for_slab.youngMod = Deck.Em * 1000000
        'second moment of area for each load case
        Select Case LC
            ' Second moments per metre in mm⁴ are converted to m⁴ by dividing by 1e12.
            Case en_load_combination.EC_lc1, en_load_combination.EC_lc2, en_load_combination.fire
                pim_object_use_for_slab.Imajor = Deck.Ix_mean / 1000000000000
            Case en_load_combination.sls_deflection_dynamic
                pim_object_use_for_slab.Imajor = Deck.Ix_dyn / 1000000000000
            Case en_load_combination.sls_deflection_imposed_additional_services_screeds_finishes
                pim_object_use_for_slab.Imajor = Deck.Ix_mean / 1000000000000
            Case en_load_combination.sls_deflection_imposed_occupancy_partitions
                pim_object_use_for_slab.Imajor = Deck.Ix_mean / 1000000000000
        End Select

        ' The result record supplies the maximum unity factor, the element arrays and the shear
        ' diagram area returned through the ByRef arguments.
        slab_res = pim_object_use_for_slab.lorvara_Partial_Interaction_Method(Deck.LongShearMeth)

        maxUF = slab_res.UF_max
        bem = slab_res.bem_for_moment_and_longShear
        bev = slab_res.bev_for_vertical_shear
        ufs = slab_res.UF_pim
        Av = slab_res.results_shear_diagram_area
    End Sub

    Public Sub chkShearBond(ByRef Fail As Boolean, ByRef UF As Single, ByRef strix As String)
        ' checks the shear bond strength in the slab in terms of an Lv value
        ' the check is made at normal stage
        ' NOTE NS.Lv is in metres but Ia is in mm
        Dim d, Ap, Aw, db, dc, dsc, dsd, Dw, fck30, nc, El, Ia, Mbar, Pstud, fbs, VStud, nud, VS1, VS2, xw, Vmax, studs_per_m, Qk As Single
        ' Runs the m-k shear bond method for BS5950, or for Eurocode when that method is selected;
        ' otherwise ufs.gg is zeroed and nothing else changes.
        If curProject.icode = design_code.BS5950 Or Deck.LongShearMeth = en_longShearMeth.mk Then
            Call calcGeomData(Ap, Aw, Dw, dsd, xw) ' to obtain the geometric parameters
            d = Bar.Apm
            db = Slab.h - Bar.yr
            nud = 0
            fbs = 0
            VStud = 0
            If typeofdeck = typeofdeck_index.Deep_Deck Then
                Ap = 1333 * Deck.t / 1.21
                dsd = Slab.h - 105
            End If
            El = Slab.Leff
            ' Without additional loads the shear span is a quarter of Leff; with them, NS.Lv keeps
            ' the value already set.
            If NUMALL = 0 And NUMALR = 0 Then NS.Lv = El / 4
            Ia = NS.Lv * 1000

            If curProject.icode = design_code.BS5950 Then
                dc = Deck.dc
                ' BS5950 shear bond resistance in N per metre: the depth to the deck centroid over
                ' 1.25, times the sum of Deck.Mr × Ap over the shear span in mm and Deck.Kr times
                ' the square root of fcu.
                nud = 1000 * dsd / 1.25 * (Deck.Mr * Ap / (1000 * Ia) + Deck.Kr * Math.Sqrt(Slab.fcu))
                If curProject.icode = design_code.BS5950 Then
                    Mbar = d * Bar.py / 1.05 * (Slab.h - Bar.yr - dc / 2) ' moment taken by the bars
                    fbs = Mbar / Ia
                    dsc = 1.1 * Stud.dia
                    fck30 = 30
                    nc = Math.Min(4, IIf(dsc > 0, 1 + fck30 / dsc, Single.PositiveInfinity))
                    ' Studs add end anchorage. Table5 gives a stud capacity, reduced by 10% for
                    ' lightweight concrete; 40% of it per stud, times studs per metre and the
                    ' lever arm, over the shear span.
                    If Stud.Use And Stud.No <> 0 AndAlso curProject.icode = design_code.BS5950 Then
                        ' end anchorage of the shear studs
                        Call Table5(Qk)
                        If Slab.type = 1 Then Qk = 0.9 * Qk
                        Pstud = 0.4 * Qk * 1000
                        studs_per_m = Stud.No * 1000 / Deck.st
                        Dim Vstud_calc As Single = studs_per_m * Pstud * (dsd - dc / 2) / Ia
                        VStud = Vstud_calc
                        Stud.pa = Pstud
                    End If
                End If
                ' Unpropped decks subtract the end shear of the deck, concrete and reinforcement
                ' loads, half the span times their sum: 2.65 kN/m² on a 4 m span removes 5.3 kN.
                If Deck.Prop <> 0 Then
                    NS.Vas = NS.Va
                Else
                    NS.Vas = NS.Va - 1 * (lLoad.dld + lLoad.dlc + lLoad.reinft) * 0.5 * El * 1.0
                End If
                fbs = 0
                ' Studs can raise the resistance, but to no more than 1.5 times nud; without
                ' studs, NS.VS equals nud / 1000.
                Vmax = (nud + 0.5 * VStud) / 1000
                NS.VS = 1.5 * nud / 1000  ' in kN
                NS.VS = Math.Min(NS.VS, Vmax)
                NS.V_deck = nud

                ufs.gg = NS.Vas / NS.VS
                UF = ufs.gg
            Else
                ' EC3-4 longitudinal shear
                Dim slabC As New EC_slab_section_check
                Dim bw As Double = Deck.h / 1000
                Dim dsc_EC As Double = Stud.dia / 1000
                ' b1 is the trough width plus one web's horizontal run, or st − wcr when that is
                ' narrower than wtr.
                Dim b1 As Double = (Deck.wtr + (Deck.st - Deck.wtr - Deck.wcr) / 2) / 1000
                Dim legLnth As Single = Deck.st - Deck.wcr
                If legLnth < Deck.wtr Then
                    b1 = legLnth / 1000
                End If
                Dim tp As Double = Deck.t / 1000
                Dim fypd As Double = Deck.py * 1000000
                Dim fcd As Double = Slab.fck * 1000000
                Dim Ep As Double = 450000000.0
                Dim gamma_VS As Double = Europsf.gamma_VS
                Dim Ecm As Double = Slab.Ecm * 1000000000.0
                Dim dp As Double = dsd / 1000
                Dim Mpa As Double = Deck.Mr * 1000000
                Dim Kr As Double = Deck.Kr * 1000000
                Dim Ape As Double = Ap / 1000000
                Dim Lpa1 As Double = NS.Lv1_EC
                Dim Lpa2 As Double = NS.Lv2_EC
                Dim use_Longitudinal_shear_ec As Double = Double.NaN
                Dim Av1_ec As Double = Double.NaN
                slabC.EC_NS_slab_Longitudinal_shear(Stud.No, Stud.Use, bw, dsc_EC, b1, tp, fypd, fcd, Ep, gamma_VS, Ecm, dp, Mpa, Kr, Ape, Lpa1, Lpa2, use_Longitudinal_shear_ec, Av1_ec, rslt_intermediate)

                VS1 = use_Longitudinal_shear_ec / 1000.0
                VS2 = Av1_ec / 1000.0

                If Deck.Prop <> 0 Then
                    NS.Vas1_EC = NS.Va1_EC
                    NS.Vas2_EC = NS.Va2_EC
                Else
                    NS.Vas1_EC = NS.Va1_EC - 1 * (lLoad.dld + lLoad.dlc + lLoad.reinft) * 0.5 * El * 1.0
                    NS.Vas2_EC = NS.Va2_EC - 1 * (lLoad.dld + lLoad.dlc + lLoad.reinft) * 0.5 * El * 1.0
                End If

                Dim slab_design_UF1_Euro As Single = NS.Vas1_EC / VS1
                Dim slab_design_UF2_Euro As Single = NS.Vas2_EC / VS2
                UF = Math.Max(slab_design_UF1_Euro, slab_design_UF2_Euro)

                If (slab_design_UF1_Euro >= slab_design_UF2_Euro) Then
                    NS.VS = VS1
                    NS.V_deck = VS1
                    NS.Lv = NS.Lv1_EC
                    NS.Vas = NS.Vas1_EC
                Else
                    NS.VS = VS2
                    NS.V_deck = VS2
                    NS.Lv = NS.Lv2_EC
                    NS.Vas = NS.Vas2_EC
                End If

                ufs.gg1 = slab_design_UF1_Euro
                ufs.gg2 = slab_design_UF2_Euro
                ufs.gg = Math.Max(slab_design_UF1_Euro, slab_design_UF2_Euro)
            End If
            NS.V_bar = fbs
            NS.M_bar = Mbar
            NS.V_stud = VStud
            If ufs.ns < ufs.gg Then ufs.ns = ufs.gg
        Else
            ufs.gg = 0.0
        End If
    End Sub

    ''' <summary>
    ''' Eurocode shear resistance of the deck webs, from EC_CS_slab_Shear_resist_Cross_section with
    ''' an unstiffened web. The applied shear is CS.Va for a single bay or CS.VaMMaxOverallShear
    ''' otherwise, converted from kN to N. fbv, V_bRd and UF come back from that call; Analyse and
    ''' chkV divide V_bRd by 1000.
    ''' </summary>
    Public Sub ShearResistance_EC(ByVal nospans As Integer, ByRef fbv As Double, ByRef V_bRd As Double, ByRef UF As Double)
        Dim Bt, Ep As Double
        Dim pim_slab_check As New EC_slab_section_check
        Dim fypd, gammam0_material_partial_fact, profile_web_height, alphar_profile_inclination, phi_deg As Double
        Dim Vds As CommonTypes.rslt_int
        Dim en_ec_ms_at_less As SlabTypes.en_EC_metal_sheet_stiffening_at_support = SlabTypes.en_EC_metal_sheet_stiffening_at_support.web_without_stiffening
        en_ec_ms_at_less = SlabTypes.en_EC_metal_sheet_stiffening_at_support.web_without_stiffening

        ' half rib width in m
        Bt = (Deck.st - Deck.wcr + Deck.wtr) / 2 / 1000
        ' slant height of the web in m
        Dim web_slant_height As Double = Math.Sqrt((Bt - Deck.wtr / 1000) ^ 2 + (Deck.h / 1000 - Deck.t / 1000) ^ 2)
        profile_web_height = (Deck.h - Deck.t) / 1000

        Dim betap_profile_thickness, b1, msag_Ed As Double
        Dim slab_throat_opposite_side As Double = Deck.st - Deck.wcr
        ' Web angle from its rise over its horizontal run. With st 300, wcr 40, wtr 120, h 60 and
        ' t 1, Bt is 0.19 m and the angle is atan(0.059 / 0.07) ≈ 40.1°. When st − wcr is below
        ' wtr, the run is half their difference.
        If slab_throat_opposite_side < Deck.wtr Then
            Dim bct2 As Double = (Deck.wtr - slab_throat_opposite_side) / 2000.0
            alphar_profile_inclination = Math.Atan((Deck.h / 1000 - Deck.t / 1000) / bct2)
        Else
            alphar_profile_inclination = Math.Atan((Deck.h / 1000 - Deck.t / 1000) / (Bt - Deck.wtr / 1000))
        End If

        'thickness of profile m
        betap_profile_thickness = Deck.t / 1000
        'partial factor
        gammam0_material_partial_fact = Europsf.gamm0

        'the shear force in the shear span
        msag_Ed = Double.NaN
        If nospans = 1 Then
            msag_Ed = CS.Va * 1000
        Else
            msag_Ed = CS.VaMMaxOverallShear * 1000
        End If

        fypd = Deck.py * 1000000
        Ep = Deck.Em * 1000000000.0
        b1 = Deck.st / 1000
        phi_deg = alphar_profile_inclination * 180 / Math.PI

        pim_slab_check.EC_CS_slab_Shear_resist_Cross_section(profile_web_height, web_slant_height, b1, betap_profile_thickness, phi_deg, gammam0_material_partial_fact, _
                msag_Ed, fypd, Ep, en_ec_ms_at_less, fbv, V_bRd, UF, strix, Vds)
    End Sub
    ''' <summary>
    ''' Vertical shear check. At stage 1 it finds the deck web shear resistance, sets ufs.bb and
    ''' raises ufs.cs. At stage 2 it finds the composite slab's resistance, sets ufs.hh and raises
    ''' ufs.ns. ds is returned as modified for the stage-2 calculation.
    ''' </summary>
    Public Sub chkV(ByRef Fail As Boolean, ByRef bR As Single, ByRef ds As Single, ByRef v As Single, ByRef vc As Single, ByRef VRc As Single, ByRef VRp As Single, ByRef UF As Single, ByRef strix As String)
        ' to determine whether the section will withstand the end reaction at the support
        ' conStage is 1 for the construction stage and 2 for the normal stage
        Dim d, Ap, pt, ptDeck, ptBar, Aw, db, Cu, ds0, Dw, Es, eta, Fbar, fcuLim, Fdeck, hdo, ha, kv, lambdaW As Single
        Dim spanTypeIndex As Single = (Deck.Prop + 1) * SpanType
        Dim rho, sinW, tauRD, xw As Single
        ' call a sub to calculate the geom data
        Call calcGeomData(Ap, Aw, Dw, ds, xw)
        Es = Deck.Em * 1000
        sinW = Deck.h / Math.Sqrt(xw ^ 2 + Deck.h ^ 2)
        If conStage = 1 Then
            If curProject.icode = design_code.BS5950 Then
                ' shear strength of the webs
                lambdaW = Dw / Deck.t * Math.Sqrt(Deck.py / Es)
                If lambdaW > 4 Then
                    CS.pv_Renamed = 5.6 * Deck.py / lambdaW ^ 2
                ElseIf lambdaW <= 4 And lambdaW > 2.33 Then
                    CS.pv_Renamed = 1.4 * Deck.py / lambdaW
                ElseIf lambdaW <= 2.33 Then
                    CS.pv_Renamed = 0.6 * Deck.py
                End If
                CS.pb = CS.pv_Renamed
                ' Two webs per pitch, scaled to a metre width; with sinW 0.651 the example gives
                ' about 37.2 kN/m.
                CS.Vr = CS.pv_Renamed * Deck.t * Dw * sinW * 2 * 1000 / Deck.st / 1000
                ' Unequal double spans use the support shear CS.VaM, other multi-bay decks halve
                ' CS.Va, and a single bay uses CS.Va.
                If SpanType = spanType_index.stDOUBLEorCONTINUOUS And (Math.Abs(SPAN1 - SPAN2) > 0.01) Then
                    ufs.bb = CS.VaM / CS.Vr
                ElseIf spanTypeIndex > 1 Then
                    ufs.bb = CS.Va / 2 / CS.Vr
                Else
                    ufs.bb = CS.Va / CS.Vr
                End If
            Else
                Dim fbv As Single
                Dim V_bRd As Double = Double.NaN
                Call ShearResistance_EC(spanTypeIndex, fbv, V_bRd, UF)
                CS.Vr = V_bRd / 1000.0
                Deck.Vr = CS.Vr
                ufs.bb = UF
            End If
            If ufs.cs < ufs.bb Then ufs.cs = ufs.bb
        Else
            If Deck.wcr + Deck.wtr > Deck.st Then
                ' the concrete effective width is the narrower of the crown or waist widths
                bR = MIN(Deck.st - Deck.wcr, Deck.wtr)
            Else
                bR = (Deck.st - Deck.wcr + Deck.wtr) / 2
            End If

            ha = Slab.h
            hdo = Deck.h

            d = Bar.Apm      'area of steel per metre width
            db = Slab.h - Bar.yr
            ds0 = ds
            If typeofdeck = typeofdeck_index.Deep_Deck Then
                Ap = 1333 * Deck.t / 1.21
                ds = Slab.h - 105
                ds0 = ds
            End If

            If curProject.icode = design_code.BS5950 Then
                Fbar = d * Bar.py / 1.05
                Fdeck = 0.93 * Ap * Deck.py
                ' this is the depth to the tension system allowing for the different yield strengths of the steel
                ds = (Fdeck * ds + Fbar * db) / (Fdeck + Fbar)
                If typeofdeck = typeofdeck_index.Deep_Deck Then
                    VRp = Deck.Pw
                    ds = db
                    ' Deep decks add the web resistance Deck.Pw and measure from the bars only.
                    ' Shallow decks add the deck and bar steel percentages, each capped at 3 and
                    ' the total also capped at 3.
                    pt = MIN(d * 100 / (bR * ds * 1000 / Deck.st), 3)
                Else
                    VRp = 0
                    ptDeck = MIN(Ap * 100 / (1000 * ds0), 3)
                    ptBar = MIN(d * 100 / (bR * db * 1000 / Deck.st), 3)
                    pt = MIN(ptDeck + ptBar, 3)
                End If
                Cu = MAX(400 / ds, 1)
                fcuLim = MIN(Slab.fcu, 40)
                ' pt 0.5, ds 100 (Cu 4) and fcu 30 give vc ≈ 0.75 N/mm², well below the caps of
                ' 0.8√fcu and 5.
                vc = MIN(MIN(0.79 * pt ^ (1 / 3) * Cu ^ 0.25 / 1.25 * (fcuLim / 25) ^ (1 / 3), 0.8 * Math.Sqrt(fcuLim)), 5)
                If Slab.type = 1 Then vc = vc * 0.8 ' lightweight concrete

                ' Concrete resistance per metre width in kN.
                VRc = bR * ds * vc * 1000 / Deck.st / 1000
                NS.Vr = VRc + VRp
                ufs.hh = NS.Va / NS.Vr
                UF = ufs.hh
                ' Shear stress carried beyond the deck's own resistance, floored at 0.
                v = Math.Max(0.0F, (NS.Va - VRp) / (bR * ds * 1000 / Deck.st / 1000))
                NS.v = v
                NS.tauRD = tauRD
                NS.vc = vc
                NS.kv = kv
                Deck.rho = rho
                NS.eta = eta
                NS.VRc = VRc
                NS.VRp = VRp
                Deck.bR = bR
                Deck.ds_V = ds
            Else
                'EC3-4 vertical shear resistance
                Dim btop_bottom_width As Double = Deck.wtr / 1000
                Dim st As Double = Deck.st / 1000
                'depth of concrete to the deck centroid in m
                Dim hha As Double = (Slab.h - Deck.yp) / 1000
                'area of reinforcement in m^2
                Dim Asl As Double = Mesh.A / 1000000
                'partial factor for concrete
                Dim gammaC As Double = Europsf.gamc
                'concrete cylinder strength in Pa
                Dim fck As Double = Slab.fck * 1000000
                ' shear force for load combination 1
                Dim VEdr As Double = NS.Va1_EC * 1000
                ' shear force for load combination 2
                Dim VEdrr As Double = NS.Va2_EC * 1000
                Dim VRd1, UF1, VRd2, UF2 As Double
                Dim rslt1, rslt2 As CommonTypes.rslt_int

                Dim slabA As New EC_slab_section_check
                ' NS.Va is then overwritten with the governing combination's shear. A tie goes to
                ' combination 2.
                ' As in the BS branch, a deep deck adds its web resistance Deck.Pw (kN), here in N.
                Dim deckPw As Double = IIf(typeofdeck = typeofdeck_index.Deep_Deck, Deck.Pw * 1000, 0)
                slabA.EC_NS_slab_Shear_resist_Cross_section(btop_bottom_width, st, hha, Asl, gammaC, fck, VEdr, VRd1, UF1, strix, rslt1, deckPw)
                slabA.EC_NS_slab_Shear_resist_Cross_section(btop_bottom_width, st, hha, Asl, gammaC, fck, VEdrr, VRd2, UF2, strix, rslt2, deckPw)
                ' keep the governing load combination
                If UF1 > UF2 Then
                    NS.Va = VEdr / 1000.0
                    ufs.hh = UF1
                    NS.Vr = VRd1 / 1000.0
                    rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.bw = rslt1.EC_NS_slab_Shear_resist_Cross_section.bw
                    rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.C_Rdc = rslt1.EC_NS_slab_Shear_resist_Cross_section.C_Rdc
                    rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.dp_mm = rslt1.EC_NS_slab_Shear_resist_Cross_section.dp_mm
                    rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.k = rslt1.EC_NS_slab_Shear_resist_Cross_section.k
                    rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.nu_min = rslt1.EC_NS_slab_Shear_resist_Cross_section.nu_min
                    rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.rho_l = rslt1.EC_NS_slab_Shear_resist_Cross_section.rho_l
                Else
                    NS.Va = VEdrr / 1000.0
                    ufs.hh = UF2
                    NS.Vr = VRd2 / 1000.0
                    rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.bw = rslt2.EC_NS_slab_Shear_resist_Cross_section.bw
                    rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.C_Rdc = rslt2.EC_NS_slab_Shear_resist_Cross_section.C_Rdc
                    rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.dp_mm = rslt2.EC_NS_slab_Shear_resist_Cross_section.dp_mm
                    rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.k = rslt2.EC_NS_slab_Shear_resist_Cross_section.k
                    rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.nu_min = rslt2.EC_NS_slab_Shear_resist_Cross_section.nu_min
                    rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.rho_l = rslt2.EC_NS_slab_Shear_resist_Cross_section.rho_l
                End If
            End If
            If ufs.ns < ufs.hh Then ufs.ns = ufs.hh  ' higher number of the two
        End If
    End Sub

    ''' <summary>
    ''' Punching check for each across-span (ALR) and patch (ALL) load. Each table row gets its
    ''' resistance, action and ratio in columns 6 to 8, plus the Eurocode detail in 9 to 12. Loads
    ''' at the same place are merged, and the largest ratio sets ufs.pp and the Punch record. With
    ''' no additional loads it exits after clearing ufs.pp and four Punch fields. NS.udlT from chkBM
    ''' must be set first.
    ''' </summary>
    Public Sub chkPunchShear(ByRef ds As Single, ByRef W_total As Single, ByRef VS As Single, ByRef UF As Single, ByRef FailLoad As String, ByRef LoadType As Single, ByRef PunchVmax As Single, ByRef PunchVdes As Single, ByRef shearA As Single, ByRef strix As String)
        ufs.pp = 0.0
        Punch.shearA = 0.0
        Punch.punchVMax = 0.0
        Punch.punchVdes = 0.0
        Dim Apm, Ap, pt, ptMix, ptBar, ptDeck, Aw, loadWidth, lenX, lenY, Cu, ds0, Dw, UC, fcuLim, Lp, perimLoaded, Aa, gama, vStress, vLoaded, vc, loadThk As Single

        ' go through each group of loads in turn and take the one with the highest unity factor
        If NUMALL = 0 And NUMALR = 0 Then Exit Sub
        Dim loadVal, udlPart, addLoad, alrPos, allEnd, allStart, xw As Single
        Call calcGeomData(Ap, Aw, Dw, ds, xw)
        ds0 = ds
        Apm = Bar.Apm
        ' Bar reinforcement percentage over the topping, at least 0.15: 142 mm²/m over a 70 mm
        ' topping gives 142 / 700 ≈ 0.20.
        ptBar = Math.Max(0.15, Apm / (10 * (Slab.h - Deck.h)))
        ptDeck = 0.15
        If curProject.icode = design_code.BS5950 Then
            gama = UKpsf.live
        Else
            gama = Europsf.gamq
        End If
        ' additional line loads across the span
        For c_AEL As Single = 1 To NUMALR
            loadVal = lLoad.ALR(c_AEL, 1)
            loadWidth = lLoad.ALR(c_AEL, 2)
            loadThk = lLoad.ALR(c_AEL, 3)
            alrPos = lLoad.ALR(c_AEL, 4)
            lenX = loadWidth
            lenY = 1000
            If curProject.icode = design_code.BS5950 Then
                If lLoad.ALRt(c_AEL) = "L" Then
                    UC = UKpsf.live
                Else
                    UC = UKpsf.sdead
                End If
            Else
                If lLoad.ALRt(c_AEL) = "L" Then
                    UC = Europsf.gamq
                Else
                    UC = Europsf.gamg
                End If
            End If
            ' Load on the footprint: NS.udlT less lLoad.ilo times its factor, over the load width
            ' per metre run, plus the factored line load.
            udlPart = (NS.udlT - lLoad.ilo * gama) * 1 * loadWidth / 1000
            addLoad = loadVal * 1 * UC
            W_total = udlPart + addLoad
            If curProject.icode = design_code.BS5950 Then
                ds = Slab.h - Bar.yr
                pt = MIN(ptBar, 3)
                Cu = MAX(400 / (Slab.h - Deck.h), 1)
                fcuLim = MIN(Slab.fcu, 40)
                vc = MIN(MIN(0.79 * pt ^ (1 / 3) * Cu ^ 0.25 / 1.25 * (fcuLim / 25) ^ (1 / 3), 0.8 * Math.Sqrt(fcuLim)), 5)
                If Slab.type = 1 Then vc = vc * 0.8 ' lightweight concrete
                ' An across-span load is checked over a 1 m run with two shear faces through the
                ' topping: 20 kN over 2 × 1000 × 70 mm² gives 0.14 N/mm².
                Lp = 2 * lenY
                shearA = Lp * (Slab.h - Deck.h)
                vStress = W_total * 1000 / shearA
                lLoad.ALR(c_AEL, 6) = vc
                lLoad.ALR(c_AEL, 7) = vStress
                lLoad.ALR(c_AEL, 8) = vStress / vc
            Else
                Dim punchdata As New EC_slab_section_check
                Dim Ym3 As Double = W_total * 1000
                Dim hp As Double = Deck.h / 1000 'mm to m
                Dim h_slab As Double = Slab.h / 1000
                Dim dp As Double = (Slab.h - Deck.yp) / 1000
                Dim B1 As Double = 1
                Dim Bv As Double = lLoad.ALR(c_AEL, 2) / 1000
                Dim d1 As Double = Mesh.A / 1000000.0
                Dim d2 As Double = Mesh.A / 1000000.0
                Dim fck As Double = Slab.fck * 1000000.0
                Dim gammaC As Double = Europsf.gamc
                Dim vmax As Double
                Dim vRatio As Double
                Dim rslt_punch As CommonTypes.rslt_int
                Call punchdata.EC_NS_slab_Punching_shear(Ym3, hp, h_slab, dp, B1, Bv, d1, d2, fck, gammaC, vmax, vRatio, strix, rslt_punch)
                ' For Eurocode, column 6 holds the resistance from vmax, column 7 the action in kN
                ' and column 8 the ratio.
                lLoad.ALR(c_AEL, 6) = vmax / 1000.0
                lLoad.ALR(c_AEL, 7) = Ym3 / 1000.0
                lLoad.ALR(c_AEL, 8) = vRatio
                lLoad.ALR(c_AEL, 9) = rslt_punch.EC_NS_slab_Punch_shear.nu_Rdmax / 1000000.0
                lLoad.ALR(c_AEL, 10) = rslt_punch.EC_NS_slab_Punch_shear.ShearA_conc * 1000000.0
                lLoad.ALR(c_AEL, 11) = rslt_punch.EC_NS_slab_Punch_shear.nu_Rdc / 1000000.0
                lLoad.ALR(c_AEL, 12) = rslt_punch.EC_NS_slab_Punch_shear.ShearA_control * 1000000.0
            End If
        Next
        ' add up the loads with the same position
        For c_ALR As Single = 1 To NUMALR
            lLoad.ALRflg(c_ALR) = False
        Next
        For c_ALR As Single = 1 To NUMALR
            If lLoad.ALRflg(c_ALR) = False Then
                lLoad.ALRc(c_ALR) = c_ALR
                For c_ALR_scan As Single = c_ALR + 1 To NUMALR
                    ' Loads with the same width and position are merged into the first one. Their
                    ' actions are summed, the ratio is recomputed against column 6, the label
                    ' becomes e.g. "1 and 3", and the later row is flagged so it is not used as a
                    ' base again.
                    If lLoad.ALR(c_ALR, 2) = lLoad.ALR(c_ALR_scan, 2) AndAlso lLoad.ALR(c_ALR, 4) = lLoad.ALR(c_ALR_scan, 4) Then
                        lLoad.ALR(c_ALR, 7) = lLoad.ALR(c_ALR, 7) + lLoad.ALR(c_ALR_scan, 7)
                        vc = lLoad.ALR(c_ALR, 6)
                        lLoad.ALRc(c_ALR) = lLoad.ALRc(c_ALR) & " and " & c_ALR_scan
                        lLoad.ALRflg(c_ALR_scan) = True
                        lLoad.ALR(c_ALR, 8) = lLoad.ALR(c_ALR, 7) / vc
                    End If
                Next c_ALR_scan
            End If
        Next c_ALR
        For c_ALR As Single = 1 To NUMALR
            ' Only a strictly greater ratio wins, so among equal ratios the first row is kept, and
            ' a patch load replaces an across-span load only with a higher ratio.
            If lLoad.ALR(c_ALR, 8) > ufs.pp Then
                ufs.pp = lLoad.ALR(c_ALR, 8)
                FailLoad = lLoad.ALRc(c_ALR)
                LoadType = 2 ' additional line load
                PunchVmax = lLoad.ALR(c_ALR, 7)
                PunchVdes = lLoad.ALR(c_ALR, 6)
                UF = ufs.pp
                rslt_intermediate.EC_NS_slab_Punch_shear.nu_Rdmax = lLoad.ALR(c_ALR, 9)
                rslt_intermediate.EC_NS_slab_Punch_shear.ShearA_conc = lLoad.ALR(c_ALR, 10)
                rslt_intermediate.EC_NS_slab_Punch_shear.nu_Rdc = lLoad.ALR(c_ALR, 11)
                rslt_intermediate.EC_NS_slab_Punch_shear.ShearA_control = lLoad.ALR(c_ALR, 12)
            End If
        Next
        ' additional patch loads
        For c_AL As Single = 1 To NUMALL
            loadVal = lLoad.all(c_AL, 1)
            loadWidth = lLoad.all(c_AL, 2)
            loadThk = lLoad.all(c_AL, 3)
            allStart = lLoad.all(c_AL, 4)
            allEnd = lLoad.all(c_AL, 5)
            lenX = allEnd - allStart
            lenY = loadWidth
            ' Reinforcement percentage for a patch: deck and bar values weighted by the load's two
            ' sides. lenX 400 and lenY 200 with 0.15 and 0.20 give (60 + 40) / 600 ≈ 0.167.
            ptMix = (ptDeck * lenX + ptBar * lenY) / (lenX + lenY)
            If curProject.icode = design_code.BS5950 Then
                If lLoad.ALLt(c_AL) = "L" Then
                    UC = UKpsf.live
                Else
                    UC = UKpsf.sdead
                End If
            Else
                If lLoad.ALLt(c_AL) = "L" Then
                    UC = Europsf.gamq
                Else
                    UC = Europsf.gamg
                End If
            End If
            ' Share of the UDL over the footprint in m², plus the load times its length in metres,
            ' factored.
            udlPart = (NS.udlT - lLoad.ilo * gama) * lenX * lenY / 1000000
            addLoad = loadVal * lenX / 1000 * UC
            W_total = udlPart + addLoad
            If curProject.icode = design_code.BS5950 Then
                ds = Slab.h - Bar.yr
                pt = MIN(ptMix, 3)
                Cu = MAX(400 / (Slab.h - Deck.h), 1)
                fcuLim = MIN(Slab.fcu, 40)
                vc = MIN(MIN(0.79 * pt ^ (1 / 3) * Cu ^ 0.25 / 1.25 * (fcuLim / 25) ^ (1 / 3), 0.8 * Math.Sqrt(fcuLim)), 5)
                If Slab.type = 1 Then vc = vc * 0.8 ' lightweight concrete
                ' The critical perimeter grows by twice the deck and topping depths on each side:
                ' lenX 400, lenY 200, ds0 100 and a 70 mm topping give 2 × (400 + 200 + 200 + 140)
                ' = 1880 mm.
                Lp = 2 * (lenX + lenY + 2 * ds0 + 2 * (Slab.h - Deck.h))
                perimLoaded = 2 * (lenY + loadThk + (lenX + loadThk))
                shearA = Lp * (Slab.h - Deck.h)
                Aa = perimLoaded * (Slab.h - Deck.h)
                vStress = W_total * 1000 / shearA
                vLoaded = W_total * 1000 / Aa
                lLoad.all(c_AL, 6) = vc
                lLoad.all(c_AL, 7) = vStress
                lLoad.all(c_AL, 8) = vStress / vc
            Else
                Dim punchdata As New EC_slab_section_check
                Dim Ym3 As Double = W_total * 1000
                Dim hp As Double = Deck.h / 1000 'mm to m
                Dim h_slab As Double = Slab.h / 1000
                Dim dp As Double = (Slab.h - Deck.yp) / 1000
                Dim deck_profile_wdth As Double = lLoad.all(c_AL, 2) / 1000
                Dim load_length As Double = (lLoad.all(c_AL, 5) - lLoad.all(c_AL, 4)) / 1000
                Dim d1 As Double = Mesh.A / 1000000.0
                Dim d2 As Double = Mesh.A / 1000000.0
                Dim fck As Double = Slab.fck * 1000000.0
                Dim gammaC As Double = Europsf.gamc
                Dim result_vmax_nu_Rdmax As Double = Double.NaN
                Dim result_vrd_nu_Rdc As Double = Double.NaN
                Dim rslt_punch As CommonTypes.rslt_int
                Call punchdata.EC_NS_slab_Punching_shear(Ym3, hp, h_slab, dp, deck_profile_wdth, load_length, d1, d2, fck, gammaC, result_vmax_nu_Rdmax, result_vrd_nu_Rdc, strix, rslt_punch)
                lLoad.all(c_AL, 6) = result_vmax_nu_Rdmax / 1000.0
                lLoad.all(c_AL, 7) = Ym3 / 1000.0
                ' Here column 8 takes the ratio returned in result_vrd_nu_Rdc.
                lLoad.all(c_AL, 8) = result_vrd_nu_Rdc
                lLoad.all(c_AL, 9) = rslt_punch.EC_NS_slab_Punch_shear.nu_Rdmax / 1000000.0
                lLoad.all(c_AL, 10) = rslt_punch.EC_NS_slab_Punch_shear.ShearA_conc * 1000000.0
                lLoad.all(c_AL, 11) = rslt_punch.EC_NS_slab_Punch_shear.nu_Rdc / 1000000.0
                lLoad.all(c_AL, 12) = rslt_punch.EC_NS_slab_Punch_shear.ShearA_control * 1000000.0
            End If
        Next
        ' again add up if more than one load set
        For c_ALL As Single = 1 To NUMALL
            lLoad.ALLflg(c_ALL) = False
        Next
        For c_ALL As Single = 1 To NUMALL
            If lLoad.ALLflg(c_ALL) = False Then
                lLoad.ALLc(c_ALL) = c_ALL
                For c_ALL_scan As Single = c_ALL + 1 To NUMALL
                    If lLoad.all(c_ALL, 2) = lLoad.all(c_ALL_scan, 2) AndAlso lLoad.all(c_ALL, 4) = lLoad.all(c_ALL_scan, 4) AndAlso lLoad.all(c_ALL, 5) = lLoad.all(c_ALL_scan, 5) Then
                        lLoad.all(c_ALL, 7) = lLoad.all(c_ALL, 7) + lLoad.all(c_ALL_scan, 7)
                        vc = lLoad.all(c_ALL, 6)
                        lLoad.ALLc(c_ALL) = lLoad.ALLc(c_ALL) & " and " & c_ALL_scan
                        lLoad.ALLflg(c_ALL_scan) = True
                        lLoad.all(c_ALL, 8) = lLoad.all(c_ALL, 7) / vc
                    End If
                Next c_ALL_scan
            End If
        Next c_ALL
        For c_ALL As Single = 1 To NUMALL
            If lLoad.all(c_ALL, 8) > ufs.pp Then
                ufs.pp = lLoad.all(c_ALL, 8)
                FailLoad = lLoad.ALLc(c_ALL)
                LoadType = 1 ' additional patch load
                PunchVmax = lLoad.all(c_ALL, 7)
                PunchVdes = lLoad.all(c_ALL, 6)
                UF = ufs.pp
                rslt_intermediate.EC_NS_slab_Punch_shear.nu_Rdmax = lLoad.all(c_ALL, 9)
                rslt_intermediate.EC_NS_slab_Punch_shear.ShearA_conc = lLoad.all(c_ALL, 10)
                rslt_intermediate.EC_NS_slab_Punch_shear.nu_Rdc = lLoad.all(c_ALL, 11)
                rslt_intermediate.EC_NS_slab_Punch_shear.ShearA_control = lLoad.all(c_ALL, 12)
            End If
        Next
        ' make the punch shear data available for write-up
        Punch.ds = ds
        Punch.W_total = W_total
        Punch.VS = VS
        Punch.failLoad = FailLoad
        Punch.loadType = LoadType
        Punch.punchVMax = PunchVmax
        Punch.punchVdes = PunchVdes
        Punch.shearA = shearA
        Punch.nu_Rdmax = rslt_intermediate.EC_NS_slab_Punch_shear.nu_Rdmax
        Punch.nu_Rdc = rslt_intermediate.EC_NS_slab_Punch_shear.nu_Rdc
        Punch.ShearA_conc = rslt_intermediate.EC_NS_slab_Punch_shear.ShearA_conc
        Punch.ShearA_control = rslt_intermediate.EC_NS_slab_Punch_shear.ShearA_control

        If ufs.ns < ufs.pp Then ufs.ns = ufs.pp
    End Sub

    ''' <summary>
    ''' Combined hogging moment and web crushing at an internal support during construction; skipped
    ''' at stage 2 and for a single unpropped span. It reads CS.Pw, so chkWebCrush must run first.
    ''' It sets ufs.ee and raises ufs.cs.
    ''' </summary>
    Public Sub chkWCandBM(ByRef Fail As Boolean, ByRef strix As String)
        If conStage <> 1 Then Exit Sub
        If SpanType = spanType_index.stSINGLE And Deck.Prop = 0 Then Exit Sub ' as catered for in chkBMV
        ' BS5950 combines the two ratios as (M/Mr + V/Pw)/1.25, so 0.8 and 0.6 give 1.12.
        If curProject.icode = design_code.BS5950 Then
            Dim Leff As Single
            Dim mRd As Single = CS.MrN * Deck.py / Deck.pyR  ' the allowable negative moment in the section
            Dim MpRd As Single = CS.MrP * Deck.py / Deck.pyR
            Leff = Deck.Leff
            If SpanType = spanType_index.stDOUBLEorCONTINUOUS And (Math.Abs(SPAN1 - SPAN2) > 0.01) Then
                ' This test is non-zero exactly when Deck.Prop is 0: True is −1 and −1 And −5 is
                ' −5, while False gives 0.
                If (Deck.Prop = 0 And -5) <> 0 Then
                    ' redistribution of the hogging moment into the spans
                    Dim pd As Single
                    If MpRd > CS.MaPn Then
                        ' Hogging is redistributed by the spare sagging resistance, capped at
                        ' pdlim. MpRd 6, MaPn 5 and Man 8 give 25%, so ManW is 6, and on a 3 m
                        ' span VaW drops by 0.25 × 8 / 3 × 2 ≈ 1.33.
                        pd = Math.Min(2 * (MpRd - CS.MaPn) / CS.Man * 100, pdlim)
                    Else
                        pd = 0
                    End If
                    CS.ManW = (1 - pd / 100) * CS.Man
                    CS.VaW = CS.Va - pd / 100 * CS.Man / Leff * 2
                    CS.pdist = pd
                Else
                    CS.ManW = CS.Man
                    CS.VaW = CS.Va
                End If
            End If
            ' combined hogging moment and web crushing
            ufs.ee = (CS.ManW / mRd + CS.VaW / CS.Pw) / 1.25
        Else
            ' interaction of moments and support reactions
            Dim EC_slab_section_check_obj As New EC_slab_section_check
            Dim vM, VbmRd, mRd, Map, mdist, NcWpqm As Double
            Dim UFee As Double = Double.NaN
            Dim m_s_edge As Double = Double.NaN
            Dim m_s_intm As Double = Double.NaN
            ' Eurocode: the end-support and maximum-reaction pairs are converted to N and N·m for
            ' the interaction check, which returns the governing ratio and the edge and
            ' intermediate ratios.
            Map = CS.ManW * 1000
            vM = CS.VaW * 1000
            mdist = CS.ManWMaxReac * 1000
            VbmRd = CS.VaWMaxReac * 1000
            mRd = Deck.MrN * 1000
            NcWpqm = Deck.Pw * 1000
            Dim UF_R_Case1, UF_R_Case2, MrN_Case1, MrN_Case2 As Double
            Call EC_slab_section_check_obj.EC_CS_slab_Web_Crushing_and_Moment_Interaction(Map, vM, mdist, VbmRd, mRd, NcWpqm, UFee, m_s_edge, m_s_intm, UF_R_Case1, UF_R_Case2, strix, MrN_Case1, MrN_Case2)
            ufs.ee1 = m_s_edge
            ufs.ee2 = m_s_intm
            ufs.ee = UFee
        End If
        If ufs.cs < ufs.ee Then ufs.cs = ufs.ee
    End Sub

    ''' <summary>
    ''' Web crushing at the supports during construction; the method does not test conStage. It sets
    ''' CS.Pw (and, for Eurocode, Deck.Pw) and ufs.cc, and raises ufs.cs.
    ''' </summary>
    Public Sub chkWebCrush(ByRef Fail As Boolean, ByRef strix As String)
        ' checks for web crushing at the supports
        Dim Ap, Aw, ds, Dw, Es, k1, k2, k3, k4, k5, bearing, la, Pw, PwRib, fpm, rint, tw, phi, xw As Single
        Call calcGeomData(Ap, Aw, Dw, ds, xw)

        fpm = Deck.py
        tw = Deck.t
        rint = 2.5 * tw ' internal bend radius
        Es = Deck.Em * 1000
        Dim crushingred, PwWCC, supW, tDeck, wcc As Single
        Select Case curProject.icode
            Case design_code.BS5950
                ' Deep unpropped decks keep CS.Pw as seeded by calcResistances.
                If typeofdeck = typeofdeck_index.Deep_Deck And Deck.Prop = 0 Then
                    Pw = CS.Pw
                Else
                    ' web angle in degrees
                    phi = Math.Atan(Deck.h / xw) * 180 / 3.1415926
                    ' la is 1 at internal supports or props and 0.5 for a single unpropped span;
                    ' the bearing is the support or prop width, capped at 200 mm.
                    If SpanType <> spanType_index.stSINGLE Or Deck.Prop <> 0 Then
                        la = 1
                    Else
                        la = 0.5
                    End If
                    If Deck.Prop = 0 Then
                        bearing = SupWidth
                    Else
                        bearing = propWidth
                    End If
                    If typeofdeck = typeofdeck_index.Deep_Deck And Deck.Prop = 0 Then
                        bearing = 75
                    End If
                    bearing = MIN(bearing, 200)
                    ' web crushing resistance per web
                    k1 = 0.15 * la * tw ^ 2
                    k2 = Math.Sqrt(Es * fpm)
                    k3 = 1 - 0.1 * Math.Sqrt(rint / tw)
                    k4 = 0.5 + Math.Sqrt(bearing / 50 / tw)
                    k5 = 2.4 + (phi / 90) ^ 2
                    PwRib = 2 * k1 * k2 * k3 * k4 * k5 / 1000
                    Pw = PwRib * 1000 / Deck.st
                    crushingred = 1
                    ' A tabulated Deck.WCC other than 0 or 99 replaces the formula, scaled by the
                    ' support width: WCC 10, support 100 and t 1 give 10 × (0.5 + √2) ≈ 19.1.
                    If Deck.WCC <> 99 And Deck.WCC <> 0 Then
                        tDeck = Deck.t
                        supW = SupWidth
                        wcc = Deck.WCC
                        PwWCC = crushingred * wcc * (0.5 + (supW / (50 * tDeck)) ^ 0.5)
                        Pw = PwWCC
                    End If
                End If
                CS.Pw = Pw
                ufs.cc = CS.Va / CS.Pw
            Case design_code.EC3_EC4
                Dim EC_slab_section_check_obj As New EC_slab_section_check

                Dim nospans As Integer = (Deck.Prop + 1) * SpanType
                ' The maximum-reaction shear, and the difference between the two reaction shears,
                ' in N.
                Dim eps1_Av As Double = Math.Abs(CS.VaMWMaxReac * 1000.0)
                Dim eps2_Av As Double = Math.Abs(Math.Abs(CS.VaMWMaxReac * 1000.0) - Math.Abs(CS.VaWMaxReac * 1000.0))

                ' bearing force equal to the reaction under consideration
                Dim VEd As Double = Double.NaN
                ' A single bay takes the end reaction RLP; other decks take the largest reaction
                ' shear.
                If nospans = 1 Then
                    VEd = CS.RLP * 1000
                Else
                    VEd = CS.VaWMaxReac * 1000
                End If

                Dim radius As Double = Deck.intRadius / 1000
                Dim tp As Double = Deck.t / 1000
                Dim wccN As Double = Deck.WCC * 1000
                Dim hp As Double = (Deck.h - Deck.t) / 1000
                Dim gam_2_WC As Double = Europsf.gamm1
                Dim fypd As Double = Deck.py * 1000000.0
                Dim left_leg_length As Double
                Dim Ep As Double = Deck.Em * 1000000000.0
                Dim ss As Double
                If Deck.Prop = 0 Then
                    ss = SupWidth / 1000
                Else
                    ss = propWidth / 1000
                End If
                Dim crushFlag As Boolean = False
                Dim strCrush As String = String.Empty
                Dim yb As Double = (Deck.st - Deck.wcr + Deck.wtr) / 2 / 1000
                left_leg_length = Deck.st - Deck.wcr
                Dim left_leg_subset As Double
                Dim stanrho As Double
                If left_leg_length < Deck.wtr Then
                    left_leg_subset = (Deck.wtr - left_leg_length) / 2000.0
                    stanrho = Math.Atan((Deck.h / 1000 - Deck.t / 1000) / left_leg_subset)
                Else
                    stanrho = Math.Atan((Deck.h / 1000 - Deck.t / 1000) / (yb - Deck.wtr / 1000))
                End If
                stanrho = stanrho * 180 / Math.PI
                Dim NrD As Double = Deck.Pw * 1000
                Dim Y_1 As Double = 1.5 * (Deck.h - Deck.t) / 1000.0
                Dim b1 As Double = Deck.st / 1000
                Dim PwEdge, PwInt, UFedge, UFint As Double

                EC_slab_section_check_obj.EC_CS_slab_crushing_crippling_buckling_resist_Cross_section(VEd, eps1_Av, eps2_Av, radius, tp, b1, Y_1, gam_2_WC, nospans, wccN, NrD, hp, stanrho, ss, fypd, Ep, _
                    PwEdge, PwInt, crushFlag, strCrush, UFedge, UFint, strix)
                ' A non-zero internal-support ratio takes precedence; otherwise the edge result is
                ' used. Deck.Pw is both the input NrD and an output, so a repeat call starts from
                ' the previous result.
                If UFint <> 0 Then
                    ufs.cc = UFint
                    CS.Pw = PwInt / 1000.0
                    Deck.Pw = PwInt / 1000.0
                Else
                    ufs.cc = UFedge
                    CS.Pw = PwEdge / 1000.0
                    Deck.Pw = PwEdge / 1000.0
                End If
        End Select
        If ufs.cs < ufs.cc Then ufs.cs = ufs.cc
    End Sub

    ''' <summary>
    ''' Uncracked and cracked second moments of area of the composite section per metre width, in
    ''' mm⁴, for stiffness type I_type. One rib pitch (bslab = st) is analysed with concrete
    ''' transformed by the modular ratio alpha, and the result is scaled by 1000/st. runPIMethod
    ''' calls it with types 1, 2 and 3.
    ''' </summary>
    Public Sub ElasPro(ByRef Ixu As Single, ByRef Ixc As Single, ByRef I_type As Single)
        ' uncracked and cracked second moments of area of the composite section
        Dim alpha, Ap, Aw, ds, Dw, xw, prevDepth As Single
        Dim Ac, Arib, Aweb, Abar, factorAp, Asum, Atot, Atot0, ribDepth, bslab, Mstat, residual, Moment1, Moment2, prevResidual, hc, hd, hs, Icr0, Icr1, Icr2, Ixd, I0, I1, I2 As Single
        Dim st As Single = Deck.st
        Dim tDeck As Single
        Dim wcr As Single = Deck.wcr
        Dim wtr As Single = Deck.wtr
        tDeck = Deck.t
        hd = Deck.h
        hs = Slab.h
        Abar = Bar.A
        bslab = st
        Ixd = Deck.Ix * st / 1000
        ' modular ratio for the stiffness type
        If I_type = 1 Then
            alpha = Slab.alpha
        ElseIf I_type = 2 Then
            Select Case curProject.icode
                Case design_code.BS5950
                    If Slab.type = 0 Then
                        alpha = 6
                    Else
                        alpha = 10
                    End If
                Case design_code.EC3_EC4
                    alpha = Deck.Em / Slab.Ecm
            End Select
        Else
            Select Case curProject.icode
                Case design_code.BS5950
                    If Slab.type = 0 Then
                        alpha = 15
                    Else
                        alpha = 20
                    End If
                Case design_code.EC3_EC4
                    If Slab.type = 0 Then
                        alpha = Deck.Em * 4.279 / Slab.Ecm
                    Else
                        alpha = Deck.Em * (1 + 3.278 * (Slab.rhoD / 2200) ^ 2) / Slab.Ecm
                    End If
            End Select
        End If
        Call calcGeomData(Ap, Aw, Dw, ds, xw)
        Dim xwHalf, ribWidth, stepSize, yna, depthNA, trialDepth, yDeck, yBar As Single
        If typeofdeck = typeofdeck_index.Deep_Deck Then
            ' A deep deck's steel area is scaled to the fixed effective area used in chkBM, with
            ' its centroid 105 below the top.
            factorAp = 1333 * Deck.t / 1.21 / Ap
            ds = hs - 105
            yBar = Bar.yr
        Else
            factorAp = 1
            yBar = Bar.yr
        End If
        ' Ap per metre becomes Ap per pitch; yDeck is the deck centroid's height above the soffit.
        Ap = Ap * st / 1000 * factorAp
        yDeck = hs - ds
        hc = hs - hd
        xwHalf = Math.Abs((st - wtr - wcr) / 2)
        Dw = Math.Sqrt(xwHalf ^ 2 + hd ^ 2)
        ' uncracked section
        Ac = bslab * hc / alpha
        Arib = wtr * hd / alpha
        Aweb = xwHalf * hd / alpha
        Atot0 = Ac + Arib + Aweb + Ap + Abar
        yna = (Ac * (hs - hc / 2) + Arib * hd / 2 + Aweb * hd * 2 / 3 + Abar * yBar + Ap * yDeck) / Atot0
        depthNA = hs - yna
        I0 = bslab * hc ^ 3 / 12 / alpha + wtr * hd ^ 3 / 12 / alpha + 2 * xwHalf * hd ^ 3 / 36 / alpha
        I1 = Ac * (depthNA - hc / 2) ^ 2 + Arib * (yna - hd / 2) ^ 2 + Aweb * (yna - 2 / 3 * hd) ^ 2
        I2 = Ixd + Ap * (yna - yDeck) ^ 2 + Abar * (yna - yBar) ^ 2
        Ixu = (I0 + I1 + I2) * 1000 / st
        ' cracked section, neutral axis above the ribs
        Asum = Ap + Abar
        Mstat = Ap * (hs - yDeck) + Abar * (hs - yBar)
        depthNA = (-Asum + Math.Sqrt(Asum ^ 2 + 2 * bslab * Mstat / alpha)) / (bslab / alpha)
        If Not (depthNA > hc) Then
            yna = hs - depthNA
            Ac = bslab * depthNA / alpha
            Icr0 = bslab * depthNA ^ 3 / 12 / alpha
            Icr1 = Ac * (depthNA / 2) ^ 2
            Icr2 = Ixd + Ap * (yna - yDeck) ^ 2 + Abar * (yna - yBar) ^ 2
            Ixc = (Icr0 + Icr1 + Icr2) * 1000 / st
            Exit Sub
        End If
        ' neutral axis within the ribs: search for it in steps
        stepSize = 2
        trialDepth = hc
        prevResidual = 0
        Do
            ribDepth = trialDepth - hc
            xwHalf = ribDepth / hd * (st - wcr - wtr) / 2
            ribWidth = st - wcr - 2 * xwHalf
            Ac = (bslab - ribWidth) * hc / alpha
            Arib = ribWidth * trialDepth / alpha
            Aweb = xwHalf * ribDepth / alpha
            Atot = Ac + Arib + Aweb + Abar + Ap
            Moment1 = Ac * hc / 2 + Arib * (hc + ribDepth) / 2
            Moment2 = Aweb * (hc + ribDepth / 3) + Abar * (hs - yBar) + Ap * (hs - yDeck)
            residual = (Moment1 + Moment2) / Atot - trialDepth
            If residual = 0 Then Exit Do
            If Not (prevResidual = 0 Or Math.Sign(residual) = Math.Sign(prevResidual)) Then Exit Do
            prevResidual = residual
            prevDepth = trialDepth
            trialDepth += stepSize
        Loop
        If residual = 0 Then
            depthNA = trialDepth
        Else
            ' Linear interpolation between the last two trials: residuals 1.2 at 80 mm and −0.8 at
            ' 82 mm give 80 + 1.2 / 2.0 × 2 = 81.2 mm.
            depthNA = prevDepth + prevResidual / (Math.Abs(residual) + Math.Abs(prevResidual)) * stepSize
        End If
        yna = hs - depthNA
        ribDepth = depthNA - hc
        ' The section is rebuilt at the interpolated depth, with the concrete below the axis left
        ' out.
        xwHalf = ribDepth / hd * (st - wcr - wtr) / 2
        ribWidth = st - wcr - 2 * xwHalf
        Ac = (bslab - ribWidth) * hc / alpha
        Arib = ribWidth * depthNA / alpha
        Aweb = xwHalf * ribDepth / alpha
        Icr0 = (bslab - ribWidth) * hc ^ 3 / 12 / alpha + ribWidth * depthNA ^ 3 / 12 / alpha + 2 * xwHalf * ribDepth ^ 3 / 36 / alpha
        Icr1 = Ac * (depthNA - hc / 2) ^ 2 + Arib * (depthNA / 2) ^ 2 + Aweb * (2 * ribDepth / 3) ^ 2
        Icr2 = Ixd + Ap * (yna - yDeck) ^ 2 + Abar * (yna - yBar) ^ 2
        Ixc = (Icr0 + Icr1 + Icr2) * 1000 / st
    End Sub

    ''' <summary>
    ''' Second moments computed with the deck modelled from its own plates rather than Deck.Ap and
    ''' Deck.Ix: the crown wcr × t at the deck top, the trough wtr × t at the soffit, and two webs
    ''' at mid-depth. It uses Slab.alpha only, and the cracked depth is capped at the topping depth.
    ''' </summary>
    Public Sub zElaspro(ByRef Fail As Boolean)
        Dim Ac, Arib, Aweb, Abar, Acr, alpha, Asteel, Asum, Atr, Atot, Aweb2, bslab, Dw, hd, hs, Ixc, Icr0, Icr1, Icr2, Ixu, I0, I1, I2, Mstat As Single
        Dim st As Single = Deck.st
        Dim tDeck As Single
        Dim wcr As Single = Deck.wcr
        Dim wtr As Single = Deck.wtr
        tDeck = Deck.t
        hd = Deck.h
        hs = Slab.h
        alpha = Slab.alpha
        bslab = st
        Dim xw, ybar, yna, xc As Single
        Dim yr As Single = Bar.yr
        Abar = Bar.A
        xw = Math.Abs((st - wtr - wcr) / 2)
        Dw = Math.Sqrt(xw ^ 2 + hd ^ 2)
        Ac = bslab * (hs - hd) / alpha
        Arib = wtr * hd / alpha
        Aweb = xw * hd / alpha
        Aweb2 = 2 * Dw * tDeck
        Acr = wcr * tDeck
        Atr = wtr * tDeck
        Asteel = Acr + Atr + Aweb2
        Atot = Ac + Arib + Aweb + Asteel + Abar
        yna = (Ac * (hs - (hs - hd) / 2) + Arib * hd / 2 + Aweb * hd * 2 / 3 + Acr * hd + Abar * yr + Aweb2 * hd / 2) / Atot
        Dim ytop As Single = hs - yna
        I0 = bslab * (hs - hd) ^ 3 / 12 / alpha + wtr * hd ^ 3 / 12 / alpha + 2 * xw * hd ^ 3 / 36 / alpha
        I1 = Ac * (ytop - (hs - hd) / 2) ^ 2 + Arib * (yna - hd / 2) ^ 2 + Aweb * (yna - 2 / 3 * hd) ^ 2
        I2 = Acr * (yna - hd) ^ 2 + Aweb2 * (yna - hd / 2) ^ 2 + Atr * yna ^ 2
        Ixu = (I0 + I1 + I2) * 1000 / st
        Asum = Acr + Aweb2 + Atr + Abar
        Mstat = Acr * (hs - hd) + Aweb2 * (hs - hd / 2) + Atr * hs + Abar * (hs - yr)
        xc = (-Asum + Math.Sqrt(Asum ^ 2 + 2 * bslab * Mstat / alpha)) / (bslab / alpha)
        If xc > hs - hd Then
            xc = hs - hd
        End If
        ybar = hs - yna
        Icr0 = bslab * xc ^ 3 / 12 / alpha
        Icr1 = Ac * (xc / 2) ^ 2
        Icr2 = Acr * (ybar - hd) ^ 2 + Atr * ybar ^ 2 + Aweb2 * (ybar - hd / 2) ^ 2 + Abar * (ybar - yr) ^ 2
        Ixc = (Icr0 + Icr1 + Icr2) * 1000 / st
    End Sub

    ''' <summary>
    ''' Applies RedistributeBM to the construction forces and writes the redistributed hogging
    ''' moment, shear and percentage into CS; skipped for a single unpropped span. The Eurocode
    ''' sagging resistance is Deck.MrP / gamm0 scaled by py/pyR. One NaN variable fills all the
    ''' reaction and support-shear arguments, which this caller does not use.
    ''' </summary>
    Public Sub RedistributeBM_for_BMcheck()
        If SpanType = spanType_index.stSINGLE And Deck.Prop = 0 Then Exit Sub
        Dim dummy, hogMom, L, sagMres As Single
        If curProject.icode = design_code.BS5950 Then
            sagMres = Deck.MrP * Deck.py / Deck.pyR
        Else
            sagMres = Deck.MrP / Europsf.gamm0 * Deck.py / Deck.pyR
        End If
        L = Deck.Leff
        Dim MW, pd As Single
        Dim sagMom As Single = CS.MaPn
        hogMom = CS.Man
        Dim oaShearSup As Single = CS.Va
        dummy = Single.NaN
        Dim VW As Single
        Call RedistributeBM(Deck.Prop, pdlim, L, sagMres, sagMom, hogMom, oaShearSup, dummy, dummy, MW, VW, pd, dummy, dummy)
        CS.ManW = MW
        CS.VaW = VW
        CS.pdist = pd
    End Sub

    ''' <summary>
    ''' Redistributes only for unpropped decks. The hogging moment is cut by pd percent, where pd is
    ''' twice the spare sagging resistance over the hogging moment, capped at pdlim. The support
    ''' shear falls by 2ΔM/L and the end reaction rises by ΔM/L. sagMres 6, sagMom 5, hogMom 8 and
    ''' pdlim 30 give pd 25, MW 6 and ΔM 2; on L = 3, VW falls by 1.33. Propped decks return the
    ''' inputs and leave the two reaction outputs as they were.
    ''' </summary>
    Public Sub RedistributeBM(ByVal deck_prop As Integer, ByVal pdlim As Single, ByVal L As Single, ByVal sagMres As Single, ByVal sagMom As Single, ByVal hogMom As Single, ByVal oaShearSup As Single, ByVal LHSreaction As Single, ByVal ShearSup As Single, ByRef MW As Single, ByRef VW As Single, ByRef pd As Single, ByRef LHSreactionW As Single, ByRef ShearSupW As Single)
        ' redistribution of the hogging moment into the spans
        pd = 0
        If deck_prop = 0 Then
            If sagMres > sagMom Then
                pd = Math.Min(2 * (sagMres - sagMom) / hogMom * 100, pdlim)
            Else
                pd = 0
            End If
            MW = (1 - pd / 100) * hogMom
            VW = oaShearSup - pd / 100 * hogMom / L * 2
            LHSreactionW = LHSreaction + pd / 100 * hogMom / L
            ShearSupW = ShearSup - pd / 100 * hogMom / L
        Else
            MW = hogMom
            VW = oaShearSup
        End If
    End Sub

    ''' <summary>
    ''' Resets the error triple. Analyse and the checks test lError_Code after their steps, so a
    ''' code left from an earlier run would stop the next analysis early unless this runs first.
    ''' </summary>
    Public Sub ClearError()
        lError_Code = 0
        lError_Message = ""
        lError_Source = ""
    End Sub

End Module
