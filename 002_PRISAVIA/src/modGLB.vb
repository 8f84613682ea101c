' Global constants, record structures and shared working state for a slab and deck design
' calculation: element state codes, partial factors, per-point force and deflection results, fire
' analysis tables, loading tables, and input records for deck, slab, mesh, bars, studs and
' punching. Every member is Public module state, so all callers read and write the same instances.
' The structures that have an Initialize method size their arrays from module counters such as
' nPoints, FireDataCount, FireCalcPoints and FireCalcRPoints, so those counters must be set before
' Initialize is called. ReDim is used without Preserve, so calling Initialize again discards the
' earlier array contents.
Imports pelnoro
Imports PRISAVIA.ec_NS_concrete
Module modGLB


    '''''''''''Element state constants
    Public Const EleStdState As Short = 0
    Public Const EleEleting As Short = -1
    Public Const EleToBeDeleted As Short = -2

    '''''''''''
    Public Const conferNotAv As Single = -414243
    Public Const stringNotAv As String = "**"


    '''''''''''Eurocode Constants
    Public Const gamc As Single = 1.4
    Public Const gams As Single = 1.15

    '''''''''''Tolerance on Dowel-Action  as a result
    Public Const EC2_DowelAction_Tol As Single = 0.000001

    ''' <summary>
    ''' Holds per-point diagram arrays plus scalar results. NS, CS and rslt_NS_data are separate
    ''' instances. Assigning one to another copies the scalars, but both copies then share the same
    ''' arrays.
    ''' </summary>
    Public Structure ForcesAndResistances
        Public xi() As Double ' Depth of the top of the section (mm)
        Public Mi() As Double ' Bending moment (kN.m)
        Public Vi() As Double ' Shear force (kN/m)
        Public defii() As Double ' Total deflection (mm)
        Public defAi() As Double ' Deflection in Stage A  (mm)
        Public defDi() As Double ' Deflection in Stage D  (mm)
        ''' <summary>
        ''' Initialize does not resize this array, so it stays Nothing unless it is dimensioned
        ''' somewhere else.
        ''' </summary>
        Public defPropRem() As Double
        Public pdist As Short
        Public udlT, MrN, MrP, Vr, Vrv, Vrb, VS, Pw, def, def1, defA, defD, defP, defpr, defSuperPonding, def_Case1exclPond, def_Case1inclPond, def_Case2exclPond, def_Case2inclPond, def_Case3exclPond, def_Case3inclPond, V_deck, V_bar, M_bar, V_stud, vc, v, VRc, VRp, tauRD, kv, eta, Vpr, pv_Renamed, pb, Man, Map, MaPn, Va, Vas, Vaspr, RLM, RLP, VaM, xmP, RcUP, ManW, VaW, Av, Lv, MposMax, DiposMax, DAposMax, DDposMax, VaMW, VaWMaxReac, ManWMaxReac, VaMWMaxReac, VaMMaxOverallShear, VAMWMaxIntermShear, ManWMaxIntermShear, ManSLS, VaSLSMaxHog, VaSLS, ManSLSMaxReact, sigma_hog_sls, sigma_sag_sls, udlT_ec1, udlT_ec2, Map1_EC, Map2_EC, Va1_EC, Va2_EC, Vas1_EC, Vas2_EC, Av1_EC, Av2_EC, Lv1_EC, Lv2_EC As Single
        ''' <summary>
        ''' Sizes the six point arrays to indices 0..nPoints. For example, nPoints = 20 gives 21
        ''' points, and the default nPoints = 0 gives one point. It also zeroes fields of the global
        ''' rslt_intermediate, so initializing any instance resets values that the other instances
        ''' also read.
        ''' </summary>
        Public Sub Initialize()
            ReDim xi(0 To nPoints), Mi(0 To nPoints), Vi(0 To nPoints), defii(0 To nPoints), defAi(0 To nPoints), defDi(0 To nPoints)
            rslt_intermediate.EC_NS_slab_Longitudinal_shear.P_pbRd = 0
            rslt_intermediate.EC_NS_slab_Punch_shear.nu_Rdc = 0
            rslt_intermediate.EC_NS_slab_Punch_shear.nu_Rdmax = 0
            rslt_intermediate.EC_NS_slab_Punch_shear.ShearA_conc = 0
            rslt_intermediate.EC_NS_slab_Punch_shear.ShearA_control = 0
            rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.bw = 0
            rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.C_Rdc = 0
            rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.dp_mm = 0
            rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.k = 0
            rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.nu_min = 0
            rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.rho_l = 0
        End Sub
    End Structure

    ''' <summary>
    ''' Starts True at load.
    ''' </summary>
    Public InitFlag As Boolean = True           'flag to indicate when to initialize error handling messaging

    ''' <summary>
    ''' These three counts are independent. FireDataCount is the one that FireData.initialize uses
    ''' to size its per-step arrays.
    ''' </summary>
    Public FireDataCount As Long ' Number of deflection data points 
    Public AEIDataCount As Long ' Number of deflection data points 
    Public DataCount As Long ' Number of deflection data points 
    Public ALLOWFORCOMPREIN As Boolean '     True if compression reinforcement can yield 
    Public AllowForPeakTR0 As Short '     Specifies if the user chooses to ignore peak strength  ... 
    ' - see Modification of tensile strength of concrete, according to Likitlersuang)    
    Friend Type_of_4PB_loading As Short

    Public FireCalcPoints As Short
    Public FireCalcRPoints As Short
    Public AEICalcPoints As Short
    Public CalcPoints As Short
    Public AEICalcRPoints As Short
    Public CalcRPoints As Short

    Public Mult_Phi As Single '     Multiplies the 1000 scale factor of curv
    ''' <summary>
    ''' rholimit, xd, mff and mlimit share the 3 x 4 leading dimensions. xd and mff add a third
    ''' dimension of size 3. All are fixed-size and allocated when the module loads.
    ''' </summary>
    Public rholimit(0 To 2, 0 To 3) As Single
    Public xd(0 To 2, 0 To 3, 0 To 2) As Single
    Public mff(0 To 2, 0 To 3, 0 To 2) As Single
    Public mlimit(0 To 2, 0 To 3) As Single

    Public rw_pos(0 To 1) As Single
    Public Strain_Center_Section As Single '     Strain, at Defn = 0, as reference for numerical integration 
    Public Strain_DC_SecCent As Single '     Concrete DC Strain, at Defn = 0, as reference for numerical integration 
    ''' <summary>
    ''' Defln and Ln hold indices 0..50, while DMom, the three Mod_ arrays and LA hold 0..800. Loops
    ''' must stay within these bounds because the arrays are never resized here.
    ''' </summary>
    Public Defln(0 To 50) As Single

    Public DMom(0 To 800) As Single
    Public Ln(0 To 50) As Single
    Public Mod_DForce(0 To 800) As Single
    Public Mod_DMom(0 To 800) As Single
    Public Mod_Mom(0 To 800) As Single
    Public LA(0 To 800) As Single

    ''' <summary>
    ''' Per-step fire results. Most arrays are indexed by data step, but xi, Ri, Mi and di are
    ''' indexed by calculation point.
    ''' </summary>
    Structure FireData
        Public Rotation() As Single
        Public Moment() As Single
        Public eavv() As Single
        Public curv() As Single
        Public Force() As Single
        Public ADefl() As Single
        Public mom() As Single
        Public Adj_mom() As Single
        Public xi() As Single  ' Depth of the top of the point (mm)
        Public Ri() As Single ' The distance between the Ri and Ro (for circular) (mm)
        Public Mi() As Single ' Bending moment (kN.m)
        Public di() As Single  ' Depth of the point from centre (mm)
        Public FBond() As Single
        Public FibreSpan, Span1, Span2, clearSpan, Leff, FIL1, FIL2, SLW, ilo, ilp, total_UDL, Ma, Mhog, Msag, Mr, MposMax, upLift, Meth, prd, prdMax, Pro, UF1, UF2, UF_bond, UFbar, UFfib As Single
        Public Sub initialize()
            ' Adj_mom always has at least indices 0..50. For example, FireDataCount = 30 still
            ' gives 0..50, while FireDataCount = 80 gives 0..80.
            ReDim Rotation(0 To FireDataCount), Moment(0 To FireDataCount), eavv(0 To FireDataCount), curv(0 To FireDataCount), Force(0 To FireDataCount), ADefl(0 To FireDataCount), mom(0 To FireDataCount), Adj_mom(0 To Math.Max(FireDataCount, 50))
            ' Three different counters drive these bounds: FireCalcPoints for xi, Mi and di,
            ' FireCalcRPoints for Ri, and FireDataCount for FBond. All three must be set before
            ' initialize is called.
            ReDim xi(0 To FireCalcPoints), Ri(0 To FireCalcRPoints), Mi(0 To FireCalcPoints), di(0 To FireCalcPoints), FBond(0 To FireDataCount)
        End Sub
    End Structure

    ''' <summary>
    ''' rslt_NS_FireData and Fire are two separate FireData values. Each must be initialized on its
    ''' own.
    ''' </summary>
    Public rslt_NS_FireData As FireData
    Public rslt_NS_data As ForcesAndResistances

    ''''' Loading input
    Structure loadings
        '     Loading data
        Public ALR(,) As Single '     Reference loading 
        Public ALRc() As String
        Public ALRflg() As Boolean '     True if ALR(i) is input as a range.
        Public all(,) As Single '     Loading per unit area (kPa) (i,j) i-element no., j-cell no. 
        Public ALLc() As String
        Public ALLflg() As Boolean '     True if ALL(i) is input as a range.
        Public ALRt() As String 'Text for each reference loading stage
        Public ALLt() As String 'Text for each loading stage (ie. ALL) 
        Public ilo, ilc, ilp, scs, sfi, ssd, reinft, NFL, dlc, dlcp, dlcD, dlcW, dld, dlc_no_ponding_unfact, dlc_SuperPonding, dlcp_SuperPonding, dlcP_case1, dlcP_case2, dlcP_case3, cdL, idL, tdL, cdLA, idLA, tdLA, cdLnP, cdLAnP, cdLnPcrit, cdLPcrit, Man, MbN, MaC, MbC, MaS, MbS, VaN, VbN, VaC, VbC, Vas, VbS As Single
        'NOTE: ALLt(0) is the description of the loading which if the user selectes no LOADING from menu then code will set automatically Top and self weigth loadings
        Public Sub Initialize()
            ' Bounds are fixed whatever the loading count, with 21 rows (0..20) and 13 cells
            ' (0..12). ALR and all are addressed as (element, cell).
            ReDim ALR(0 To 20, 0 To 12), ALRc(0 To 20), ALRflg(0 To 20), all(0 To 20, 0 To 12), ALLc(0 To 20), ALLflg(0 To 20), ALRt(0 To 20), ALLt(0 To 20)
        End Sub
    End Structure


    Public rw_dow_rad As Single '     Dowel radius
    Public B_Vert_shear_on_dowels As Single '     Width of concrete under dowel

    ''' <summary>
    ''' Starts as String.Empty rather than Nothing, so string comparisons work before the first
    ''' assignment.
    ''' </summary>
    Public strix As String = String.Empty ' Holds the punch-shear type of Punching_shear calculation for strings in EC2_Flowchart.vb etc.    

    ''' <summary>
    ''' DeckData and the records that follow have no Initialize method. Their fields start at 0,
    ''' False or Nothing, and assigning a record copies all of its fields.
    ''' </summary>
    Structure DeckData
        Public Name As String
        Public grName, Indx As Short
        Public LongShearMeth As en_longShearMeth
        Public Ap, Ape, br, class_Renamed, clearSpan, db, dc, dd, ds_M, ds_V, Em, Fbar, Fcon, fdeck, h, Ix, Ix_dyn, Ix_Long, Ix_mean, Ixh, Ixh_h_case1, Ixh_s_case2, Ixh_sls_case3, Kr, Mr, EIhog_k, EIhog_m, leff, MrN, MrP, Prop, Pw, py, pyR, rho, st, t, tau, tn, wcr, wt, wtr, yp, PNA, z, Sx, Zx, Vr, bearingW, intRadius, MfRd, MplRd, FibreDataRefYield, WCC As Single
    End Structure
    Structure SlabData
        Public class_Renamed As String
        Public reinfType As reinforcement_type
        Public type, alpha, fck, fcu, h, hs, rhoD, RhoS, rhoW, clearSpan, Leff, Ix_dyn, Ix_Long, Ix_mean, Ixu, Ixc, vcd, AcGross, Ecm, Frequency, fctm, fctk05, fctk95 As Single
    End Structure
    Structure ConcreteProps
        Public class_Renamed As String
        Public fcu, fck, fctk05, fctk95 As Single
    End Structure
    Structure MeshData
        Public type, CalculatedMesh As String
        Public Meth As ReinfDesignMethod
        Public msgDisplay As Boolean
        Public layer As Integer
        Public A, cover, dia, py, wt, limitCover As Single
    End Structure
    Structure BarData
        Public type, CalculatedBar As String
        Public Meth As ReinfDesignMethod
        Public A, Apm, dia, py, yr, wt, Area_transv_reinf_concentr_load As Single
    End Structure
    Structure StudData
        Public No As Short
        Public Use As Boolean
        Public dia, pa, pa1, pa2 As Single
    End Structure
    Structure PunchData
        Public failLoad As String
        Public loadType As Integer
        Public ds, W_total, VS, shearA, punchVMax, punchVdes, nu_Rdmax, nu_Rdc, ShearA_conc, ShearA_control As Single
    End Structure
    Structure UKpsfData
        Public dead, Fire, live, sdead As Single
    End Structure
    Structure EuroPsfValues
        Public gamg, gamq, gamm0, gamm1, gamc, gams, gamma_VS, xi, psi, psi0, psi1, psi2, psiS As Single
    End Structure
    Structure UFsData
        Public cs, ns, def, Fire, MAX, aa, aaP, aaN, bb, cc, dd, dd1, dd2, ee, ee1, ee2, ff, gg, gg1, gg2, hh, ii, i2, i21, i22, jj, kk, ll, mm, nn, oo, pp, sls_sigma_hog, sls_sigma_sag As Single
    End Structure
    Structure ProjectData
        Public icode As design_code
        Public iLocale As en_locale
        ''' <summary>
        ''' The locale, the design code and this NAD selection are stored together in curProject.
        ''' </summary>
        Public iNAD As pelnoRo.lorvaraEurocodeTypes.common.types.en_EC_NADs
        Public version As Integer
    End Structure
    Structure AnalysisOptions
        Public IEMflag, isPondingApplied, PermanentFormwork, SimplySupportedCS As Boolean
    End Structure
    Structure FibreFlags
        Public Flag As Boolean
    End Structure
    Structure PIMResults
        Public slab_res1_uls_lc1, slab_res2_uls_lc2, slab_res3_sls_deflection_imposed_occupancy_partitions, slab_res4_sls_deflection_imposed_additional_services_screeds_finishes, slab_res5_sls_deflection_dynamic, slab_res6_fire As pelnoRo.lorvaraEurocodeLibrary.EC_slab_member_check.EC_slab_PIM.pim_results_type
    End Structure

    Public Deck As DeckData
    Public Slab As SlabData
    ''' <summary>
    ''' ConcreteData and Europsfdata are declared without bounds and stay Nothing until they are
    ''' dimensioned.
    ''' </summary>
    Public ConcreteData() As ConcreteProps
    Public Mesh As MeshData
    Public Bar As BarData
    Public Stud As StudData
    Public Punch As PunchData
    Public UKpsf As UKpsfData
    Public Europsf As EuroPsfValues
    Public Europsfdata() As EuroPsfValues
    Public ufs As UFsData
    Public curProject As ProjectData
    Public AnOptions As AnalysisOptions
    Public Fibre As FibreFlags
    Public rslt_pim As PIMResults
    ''' <summary>
    ''' This record is from the library types, and ForcesAndResistances.Initialize writes into it
    ''' directly.
    ''' </summary>
    Public rslt_intermediate As pelnoRo.lorvaraEurocodeTypes.common.types.rslt_int
    Public NS, CS As ForcesAndResistances
    Public Fire As FireData
    Public lLoad As loadings
    ''' <summary>
    ''' Holds a class reference and stays Nothing until it is assigned.
    ''' </summary>
    Public double_equal As Class_Analysis_3

    ' Error state, session and inputs
    Public lError_Code As Integer
    Public lError_Message, lError_Source As String
    Public Ver, IssueDate, MyAppPath, envfile, msg As String
    Public DataSaveD, AnFlag, InFlag, iStarting, Starting As Boolean
    Public SFlag, FFlag, vFlag, pFlag, bad_data As Short
    ''' <summary>
    ''' nPoints sets the array bounds in ForcesAndResistances.Initialize, so it must be assigned
    ''' before NS or CS is initialized.
    ''' </summary>
    Public nPoints, nDiv, curVersion As Integer
    Public typeofdeck As typeofdeck_index
    Public SpanType As spanType_index
    Public conType, conStage As Short
    ''' <summary>
    ''' All spans and widths are Single and share the module scope with the fire working values
    ''' below.
    ''' </summary>
    Public SPAN, SPAN1, SPAN2, SPAN3, SupWidth, propWidth, pdlim, FBond_Lim, Vdove As Single
    Public NUMALL, NUMALR As Single
    Public ConcNo As Short
    Public UserselectedCalulateMinBar, UserselectedCalulateMinMesh, Call_Modify_MRCurve As Boolean

    ' Normal-stage diagram arrays
    Public tM(), tV(), Defi(), defA() As Single

    ' Fire input tables
    Public lFireDataArray() As Single
    ''' <summary>
    ''' FireDataArray is two-dimensional and undimensioned. lFireDataArrayCounter and DataPts are
    ''' separate Long counters that are not tied to its bounds here.
    ''' </summary>
    Public FireDataArray(,) As Single
    Public lFireDataArrayCounter As Long
    Public Phi(), Mom_Res(), eav(), DeckForce() As Single
    Public DataPts As Long

    ' Fire analysis working state
    Public FIL, FIL1, FIL2 As Single
    Public barpos, barpy, deckpy, cover As Single
    Public ADL(), ADLWid(), ADL_start(), ADL_end(), PtL(), PtWid(), locPtL() As Single
    ''' <summary>
    ''' These counters and flags are Short, which limits them to 32767.
    ''' </summary>
    Public numAD, numPtL, nseg, segS, found, Max_Stat, Bond_Stat, sign As Short
    Public xl, P_cen, ADL_mom, PtL_mom, SumADLa, SumADLb, SumPtLa, SumPtLb, ReactionA, ReactionB, ReactA_Tot, ReactB_Tot, FindPhi, FindPhi_inc, FindPhi_prev, Def_prev, Defl_limit, Defl_max, Max_mom, Min_mom, Max_App_Mom, FForce_Max, bond_len, BLen_Max, max_strain, Phi_max, Phi_Max_mom, Phi_Min_mom As Single
    Public FibreMaxSupMom, FibreMaxSpanMom, FibreMaxSpanLoc, FibreForceinSteelDeck, FibreAppliedShear, FibreShearBondCapacity, FibreBondUnityFactor As Single
    ''' <summary>
    ''' These Boolean flags start False and are shared by all fire routines, so one routine's result
    ''' stays visible to the next unless it is reset.
    ''' </summary>
    Public Pass, SagFail, HogFail, High_Rot, MaxRot, NoSolution, Limits, Single_Span, EndofDate, Fibre_Fail, lastR, First_Pass, LastStep, Out_fibre, OutputBendingDeflectionTable As Boolean

    ''' <summary>
    ''' Members start at 1, so the default SpanType value 0 matches none of them until SpanType is
    ''' assigned.
    ''' </summary>
    Enum spanType_index
        stSINGLE = 1
        stDOUBLEorCONTINUOUS = 2
        stMULTIPLE = 3
    End Enum
    Enum reinforcement_type
        rtFibre = 0
    End Enum
    ''' <summary>
    ''' BS5950 is 0, so a curProject that has not been set reads as BS5950.
    ''' </summary>
    Enum design_code
        BS5950 = 0
        EC3_EC4 = 1
    End Enum
    ''' <summary>
    ''' Members after L01_UK number on from 1, so L06_other is 6. The default value 0 matches no
    ''' locale.
    ''' </summary>
    Enum en_locale
        L01_UK = 1
        L02_NewZealand
        L03_rest_of_the_world
        L04_Ireland
        L05_Netherlands
        L06_other
    End Enum
    ''' <summary>
    ''' The only member, mdManual, is 0, so every Meth field defaults to it.
    ''' </summary>
    Enum ReinfDesignMethod
        mdManual
    End Enum
End Module

''' <summary>
''' Declared outside the module, so the enum is reachable without the module name. Its default value
''' 0 is Deep_Deck.
''' </summary>
Public Enum typeofdeck_index
    Deep_Deck = 0
    Shallow_Deck = 1
End Enum
