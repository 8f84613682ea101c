Option Strict Off
Option explicit On

Imports System.Runtime.InteropServices

Namespace PRISAVIA_DLL
''' <summary>
''' COM-visible entry point. Inputs are buffered in this instance, while results and error state are
''' held in modGLB and the other globals. Those are reached through type names, so every instance
''' reads and writes the same values.
''' </summary>
<ClassInterface(ClassInterfaceType.None), ComVisible(True), ProgId("SCI.GDADLL2"), Guid("8c0f7ee9-dbe3-418f-81f6-e96fedbd773b")> Public Class PRISAVIA

#Region " Private Vars"

    'Properties
    Dim ltypeofdeck As Integer
    ''' <summary>
    ''' Each l-prefixed field below holds one input property for this instance only. Being private,
    ''' they reach the shared globals only when SetGlobalsFromProps copies them, so two instances
    ''' can hold different inputs while sharing one set of results.
    ''' </summary>
    Dim lconType As Short
    ''' <summary>
    ''' Copied unchanged to modGLB.FBond_Lim; there is no range check, so any Single, including 0 or
    ''' a negative value, is passed on.
    ''' </summary>
    Dim lFbond_Lim As Single
    ''' <summary>
    ''' reset sets this to 40, the only load-limit input with a default other than 0; it is copied
    ''' to modGLB.pdlim.
    ''' </summary>
    Dim lpdlim As Single
    ''' <summary>
    ''' Holds only 1, 2 or 3 once set through spanType, because the setter keeps the old value for
    ''' anything else; reset starts it at 2.
    ''' </summary>
    Dim lspanType As Integer
    ''' <summary>
    ''' Read by the L and noSpans properties through span, as well as being copied to modGLB.SPAN,
    ''' so L changes at once when span is set, without a new copy.
    ''' </summary>
    Dim lspan As Single
    Dim lspan1 As Single
    ''' <summary>
    ''' analyse rewrites this field from spanType after SetGlobalsFromProps has already copied it to
    ''' SPAN2, so the rewrite changes the buffered value, not the copy.
    ''' </summary>
    Dim lspan2 As Single
    Dim lpropWidth As Single
    Dim lsupwidth As Single
    ''' <summary>
    ''' Holds 0 to 5 or 99 once set through curVersion; reset starts it at 4 and also copies it
    ''' straight to modGLB.curVersion and curProject.version.
    ''' </summary>
    Dim lcurVersion As Integer
    Dim lbar_a As Single
    Dim lbar_Area_transv_reinf_concentr_load As Single
    Dim lbar_apm As Single
    Dim lbar_dia As Single
    Dim lbar_py As Single
    Dim lbar_yr As Single
    ''' <summary>
    ''' Copied to modGLB.Vdove through the Vdove property, which writes it under the spelling
    ''' lvdove; both names are this field because VB names ignore case.
    ''' </summary>
    Dim lVdove As Single
    Dim ldeck_ap As Single
    Dim ldeck_ape As Single
    Dim ldeck_Em As Single
    Dim ldeck_h As Single
    Dim ldeck_Ix As Single
    Dim ldeck_Kr As Single
    Dim ldeck_Mr As Single
    Dim ldeck_EIhog_k As Single
    Dim ldeck_EIhog_m As Single
    Dim ldeck_MrN As Single
    Dim ldeck_MrP As Single
    Dim ldeck_Prop As Single
    Dim ldeck_Pw As Single
    ''' <summary>
    ''' Single storage behind the Integer property deck_LongShearMeth; an Integer widens into it
    ''' without loss and is copied unchanged to Deck.LongShearMeth.
    ''' </summary>
    Dim ldeck_longShearMeth As Single
    Dim ldeck_py As Single
    Dim ldeck_pyR As Single
    ''' <summary>
    ''' Copied to AnOptions.PermanentFormwork rather than to a Deck field, so the analysis sees it
    ''' as an option flag.
    ''' </summary>
    Dim ldeck_shutter As Boolean
    ''' <summary>
    ''' Copied to AnOptions.SimplySupportedCS; the Va1 property also reads it directly, so Va1
    ''' follows a new value at once, while the analysis sees it only after the copy.
    ''' </summary>
    Dim ldeck_simplySupported As Boolean
    Dim ldeck_st As Single
    Dim ldeck_t As Single
    ''' <summary>
    ''' Copied to Deck.tau, a field with a different name, so searching the globals for tauuRD finds
    ''' nothing.
    ''' </summary>
    Dim ldeck_tauuRD As Single
    Dim ldeck_tn As Single
    Dim ldeck_wcr As Single
    Dim ldeck_wt As Single
    Dim ldeck_wtr As Single
    Dim ldeck_yp As Single
    Dim ldeck_PNA As Single
    Dim ldeck_bearingW As Single
    Dim ldeck_intRadius As Single
    Dim ldeck_MfRd As Single
    Dim ldeck_MplRd As Single
    Dim ldeck_FibreDataRefYield As Single
    Dim lslab_alpha As Single
    ''' <summary>
    ''' Text, not a number; reset sets "C30" alongside slab_fcu 30, and it is copied to
    ''' Slab.class_Renamed.
    ''' </summary>
    Dim lslab_class As String
    Dim lslab_fck As Single
    Dim lslab_fcu As Single
    Dim lslab_h As Single
    Dim lslab_hs As Single
    ''' <summary>
    ''' Only 0 (Fibre) or 1 (Mesh) get past the slab_reinfType setter; reset starts it at 0.
    ''' </summary>
    Dim lslab_reinfType As Integer
    Dim lslab_rhoD As Single
    Dim lslab_RhoS As Single
    Dim lslab_rhoW As Single
    Dim lslab_type As Single
    Dim lfire_Meth As Single
    ''' <summary>
    ''' Compared, after the copy, with the copied period limit: analyse sets Fibre.Flag from
    ''' Fire.prd and Fire.prdMax, not from this field.
    ''' </summary>
    Dim lfire_prd As Single
    Dim lfire_prdmax As Single
    Dim lfire_Pro As Single
    Dim lmesh_A As Single
    Dim lmesh_cover As Single
    Dim lmesh_py As Single
    ''' <summary>
    ''' An empty string here makes calculateMesh set the calculated-mesh flag and replace the value
    ''' with "A142" during analyse.
    ''' </summary>
    Dim lmesh_type As String
    Dim lmesh_layer As Integer
    Dim lstud_dia As Single
    Dim lstud_no As Short
    Dim lstud_use As Boolean
    Dim llLoad_ilo As Single
    Dim llLoad_ilc As Single
    Dim llLoad_ilp As Single
    Dim llLoad_scs As Single
    Dim llLoad_sfi As Single
    Dim llLoad_NFL As Single
    Dim llLoad_cdL As Single
    Dim llLoad_idL As Single
    Dim llLoad_tdL As Single
    Dim llLoad_cdLA As Single
    Dim llLoad_idLA As Single
    Dim llLoad_tdLA As Single
    Dim llLoad_cdLnP As Single
    Dim llLoad_cdLAnP As Single
    Dim lpsf_dead As Single
    Dim lpsf_FIRE As Single
    Dim lpsf_live As Single
    Dim lpsf_sdead As Single
    Dim lCS_VS As Single
    ''' <summary>
    ''' Copied to Call_Modify_MRCurve by SetGlobalsFromProps; reset also sets Call_Modify_MRCurve
    ''' False directly, so both start False.
    ''' </summary>
    Dim lRun_ModifyMRCurve As Boolean
    Dim lEuropsf_gamma_G As Single
    Dim lEuropsf_gamma_Q As Single
    Dim lEuropsf_gamma_M0 As Single
    Dim lEuropsf_gamma_M1 As Single
    Dim lEuropsf_gamma_C As Single
    Dim lEuropsf_gamma_S As Single
    Dim lEuropsf_gamma_VS As Single
    Dim lEuropsf_xi As Single
    Dim lEuropsf_psi0 As Single
    Dim lEuropsf_psi1 As Single
    Dim lEuropsf_psi2 As Single
    ''' <summary>
    ''' Copied to AnOptions.IEMflag as the last option before the design code.
    ''' </summary>
    Dim liem_flag As Boolean
    ''' <summary>
    ''' Backs the Ixh property, despite the deck_ prefix on the field name, and is copied to
    ''' Deck.Ixh.
    ''' </summary>
    Dim ldeck_Ixh As Single
    Dim ldeck_WCC As Single
    ''' <summary>
    ''' Design code input. CalcGraphics reads this field itself to decide whether to run analyse
    ''' first, while the index properties and the rest of CalcGraphics read curProject.icode, which
    ''' SetGlobalsFromProps sets from it.
    ''' </summary>
    Dim lcurProject_icode As Integer
    ''' <summary>
    ''' Read through iLocale by every analyse call, so unlike the copied inputs a new value here
    ''' takes effect on the next analyse without a reset.
    ''' </summary>
    Dim lLocale As Integer

    ''' <summary>
    ''' The out_* setters write these fields, while the out_* getters return shared results such as
    ''' Max_Stat and Fire.Span1, so a value assigned through an out_* property does not read back.
    ''' </summary>
    Dim lout_Max_Stat As Single
    Dim lout_Fire_Span1 As Single
    Dim lout_Fire_Span2 As Single
    Dim lout_Fire_Force As Single
    Dim lout_Fire_FBond As Single
    Dim lout_Fire_UF_bond As Single
    Dim lout_Fire_Adj_mom As Single
    Dim lout_Slabdata_Frequency As Single
    Dim lout_Bond_Stat As Single
    Dim lout_sigma_sag_sls As Single
    Dim lout_sigma_hog_sls As Single


    'Load Data Helper Vars
    Dim index_all As Short
    ''' <summary>
    ''' Next free row of the ALR table. addPerpendicularLoad advances it by two per call, and
    ''' analyse stores index_alr - 1 as NUMALR; getPerpendicularLoad reads rows only up to that
    ''' stored count.
    ''' </summary>
    Dim index_alr As Short
    Dim index_point As Short

    ''' <summary>
    ''' Set at the end of CalcGraphics. It is the upper bound for the tV, tM, DefT and Position
    ''' indexes.
    ''' </summary>
    Dim NumberOfGraphicsPoints As Integer
    ''' <summary>
    ''' Checked by tV, tM, DefT and Position before any array access. A successful CalcGraphics sets
    ''' it True at its end; reset and any failed analyse, printCS or printNS clear it.
    ''' </summary>
    Dim CalcGraphicsCalledFlag As Boolean

    'Graphics output arrays
    Dim tMa() As Double
    ''' <summary>
    ''' tMa, tVa, Positiona and DefTa are replaced by each CalcGraphics call. BS5950 fills slots 1
    ''' to N of N + 1 slots; Eurocode fills slots 0 to N - 1 of N slots. The index properties hide
    ''' this by reading Index or Index - 1.
    ''' </summary>
    Dim tVa() As Double
    Dim Positiona() As Double
    Dim DefTa() As Double

    'Status flags
    Dim GlobalVariablesWereSetFromInputPropertiesFlag As Boolean
    ''' <summary>
    ''' True after a successful analyse. CalcGraphics saves it to decide whether analyse must run
    ''' before drawing and whether analyse must be repeated afterwards to restore the earlier
    ''' results.
    ''' </summary>
    Dim AnalyseCalledFlag As Boolean
    ''' <summary>
    ''' Set by a successful printCS; CalcGraphics repeats printCS after a rerun with another point
    ''' count when this was True before the call.
    ''' </summary>
    Dim PrintCSCalledFlag As Boolean
    ''' <summary>
    ''' Set by a successful printNS; CalcGraphics repeats printNS after a rerun with another point
    ''' count when this was True before the call.
    ''' </summary>
    Dim PrintNSCalledFlag As Boolean

#End Region

    ''' <summary>
    ''' reset sets these counters to 1 again. It also clears the shared globals, so creating an
    ''' instance wipes whatever another instance had stored there.
    ''' </summary>
    Public Sub New()
        index_all = 1
        index_alr = 1
        index_point = 1
        ' reset reports failure through its return value and the error properties; the constructor
        ' discards the return value, so Error_Code is the only trace of a failed reset in a new
        ' instance.
        reset()
    End Sub

#Region " Interface"

    'Error Properties
    Public Property Error_Code() As Integer
        Get
            ' Read from modGLB, so it is the last error set by any instance. The setter is Friend,
            ' so COM callers can read but not set it.
            Error_Code = modGLB.lError_Code
        End Get
        Friend Set(ByVal Value As Integer)
            modGLB.lError_Code = Value
        End Set
    End Property
    ''' <summary>
    ''' Reading the error properties does not clear them; the next method call or index property
    ''' read that calls ClearErrorProps does.
    ''' </summary>
    Public Property Error_Message() As String
        Get
            Error_Message = modGLB.lError_Message
        End Get
        Friend Set(ByVal Value As String)
            modGLB.lError_Message = Value
        End Set
    End Property
    Public Property Error_Source() As String
        Get
            Error_Source = modGLB.lError_Source
        End Get
        Friend Set(ByVal Value As String)
            modGLB.lError_Source = Value
        End Set
    End Property
    '---------------------------------------------

    'Output Properties accessible after CalcGraphics method has been called
    Public ReadOnly Property tV(ByVal Index As Integer) As Single
        Get
            ' Reading any index property first clears Error_Code, Error_Message and Error_Source.
            ' A caller must read the error from a failed method before reading these properties.
            ClearErrorProps()
            If Not CalcGraphicsCalledFlag Then
                tV = 0
                ' Each index property has its own pair of codes, one for the missing CalcGraphics
                ' call and one for a bad index, so Error_Code alone tells which check failed and
                ' where.
                Error_Code = -2147219497
                Error_Message = "CalcGraphics method should be called before accessing this property."
                Error_Source = "Property: tV"
            ElseIf Index < 1 Or Index > NumberOfGraphicsPoints Then
                tV = 0
                Error_Code = -2147219496
                ' With NumberOfGraphicsPoints 51 the message reads "Index is out of range: 1-51.".
                ' Index 0 is refused here even for Eurocode, whose arrays start at slot 0.
                Error_Message = "Index is out of range: 1-" & NumberOfGraphicsPoints & "."
                Error_Source = "Property: tV"
            Else
                ' BS5950 arrays start at slot 1 and Eurocode arrays at slot 0, hence Index and
                ' Index - 1. Any other design code leaves the result at 0 and sets no error.
                Select Case curProject.icode
                    Case design_code.BS5950
                        tV = tVa(Index)
                    Case design_code.EC3_EC4
                        tV = tVa(Index - 1)
                End Select
            End If
        End Get
    End Property
    Public ReadOnly Property tM(ByVal Index As Integer) As Single
        Get
            ClearErrorProps()
            ' Same two checks as tV, in the same order: the CalcGraphics check wins even when
            ' Index is also out of range, so only the first code is reported.
            If Not CalcGraphicsCalledFlag Then
                tM = 0
                Error_Code = -2147219495
                Error_Message = "CalcGraphics method should be called before accessing this property."
                Error_Source = "Property: tM"
            ElseIf Index < 1 Or Index > NumberOfGraphicsPoints Then
                tM = 0
                Error_Code = -2147219494
                Error_Message = "Index is out of range: 1-" & NumberOfGraphicsPoints & "."
                Error_Source = "Property: tM"
            Else
                Select Case curProject.icode
                    Case design_code.BS5950
                        ' tMa already holds the moment with the sign CalcGraphics gave it, so tM
                        ' returns it unchanged, unlike DefT.
                        tM = tMa(Index)
                    Case design_code.EC3_EC4
                        tM = tMa(Index - 1)
                End Select
            End If
        End Get
    End Property
    Public ReadOnly Property DefT(ByVal Index As Integer) As Single
        Get
            ClearErrorProps()
            ' Same checks and order as tV, with its own two error codes.
            If Not CalcGraphicsCalledFlag Then
                DefT = 0
                Error_Code = -2147219493
                Error_Message = "CalcGraphics method should be called before accessing this property."
                Error_Source = "Property: DefT"
            ElseIf Index < 1 Or Index > NumberOfGraphicsPoints Then
                DefT = 0
                Error_Code = -2147219492
                Error_Message = "Index is out of range: 1-" & NumberOfGraphicsPoints & "."
                Error_Source = "Property: DefT"
            Else
                Select Case curProject.icode
                    Case design_code.BS5950
                        ' Deflection is returned with its sign reversed relative to DefTa.
                        DefT = -DefTa(Index)
                    Case design_code.EC3_EC4
                        ' In the Eurocode branch DefTa holds the interpolated deflection times
                        ' 1000, so DefT returns minus that product: a stored 2.5 comes back as
                        ' -2.5.
                        DefT = -DefTa(Index - 1)
                End Select
            End If
        End Get
    End Property
    Public ReadOnly Property Position(ByVal Index As Integer) As Single
        Get
            ClearErrorProps()
            If Not CalcGraphicsCalledFlag Then
                Position = 0
                Error_Code = -2147219491
                Error_Message = "CalcGraphics method should be called before accessing this property."
                Error_Source = "Property: Position"
            ElseIf Index < 1 Or Index > NumberOfGraphicsPoints Then
                Position = 0
                Error_Code = -2147219490
                Error_Message = "Index is out of range: 1-" & NumberOfGraphicsPoints & "."
                Error_Source = "Property: Position"
            Else
                Select Case curProject.icode
                    Case design_code.BS5950
                        ' For BS5950 Positiona is an even grid from 0 to Slab.Leff: with Leff 5
                        ' and 51 points, index 26 returns 2.5.
                        Position = Positiona(Index)
                    Case design_code.EC3_EC4
                        ' For Eurocode, Positiona comes from interpolating the SLS element
                        ' centroids, so its values can differ from the even grid on which moments
                        ' and shears were sampled.
                        Position = Positiona(Index - 1)
                End Select
            End If

        End Get
    End Property

    'Additional Output Properties 
    Public ReadOnly Property Fire_xi(ByVal Index As Integer) As Single
        Get
            ClearErrorProps()
            ' No CalcGraphics check applies here. The bound is FireCalcPoints, which reset sets to
            ' 10.
            If Index < 1 Or Index > FireCalcPoints Then
                Fire_xi = 0
                Error_Code = -2147219489
                Error_Message = "Index is out of range: 1-" & FireCalcPoints & "."
                Error_Source = "Property: Fire_xi"
            Else
                ' Nothing is the state reset leaves. The property then returns 0 instead of
                ' raising.
                If Fire.xi Is Nothing Then
                    Fire_xi = 0
                Else
                    ' Index is used as given, so Fire.xi must have a slot at FireCalcPoints. The
                    ' getter has no error trap, so a shorter array raises out of the property.
                    Fire_xi = Fire.xi(Index)
                End If
            End If
        End Get
    End Property
    Public ReadOnly Property Fire_Mi(ByVal Index As Integer) As Single
        Get
            ClearErrorProps()
            ' Same bound, FireCalcPoints, and the same Nothing rule as Fire_xi, with its own error
            ' code.
            If Index < 1 Or Index > FireCalcPoints Then
                Fire_Mi = 0
                Error_Code = -2147219488
                Error_Message = "Index is out of range: 1-" & FireCalcPoints & "."
                Error_Source = "Property: Fire_Mi"
            Else
                If Fire.Mi Is Nothing Then
                    Fire_Mi = 0
                Else
                    Fire_Mi = Fire.Mi(Index)
                End If
            End If
        End Get
    End Property
    Public ReadOnly Property Fire_di(ByVal Index As Integer) As Single
        Get
            ClearErrorProps()
            ' Same bound and Nothing rule as Fire_xi and Fire_Mi, with its own error code.
            If Index < 1 Or Index > FireCalcPoints Then
                Fire_di = 0
                Error_Code = -2147219487
                Error_Message = "Index is out of range: 1-" & FireCalcPoints & "."
                Error_Source = "Property: Fire_di"
            Else
                If Fire.di Is Nothing Then
                    Fire_di = 0
                Else
                    Fire_di = Fire.di(Index)
                End If
            End If
        End Get
    End Property
    <ComVisible(True)>
    Public ReadOnly Property Fire_FibreSpan() As Single
        Get
            ' No ClearErrorProps and no checks: it returns Fire.FibreSpan as is and leaves any
            ' earlier error in place. The scalar result readers that follow behave the same way.
            Fire_FibreSpan = Fire.FibreSpan
        End Get
    End Property
    Public ReadOnly Property Fire_Ri(ByVal Index As Integer) As Single
        Get
            ClearErrorProps()
            ' Fire_Ri has its own bound, FireCalcRPoints, which reset sets to 3.
            If Index < 1 Or Index > FireCalcRPoints Then
                Fire_Ri = 0
                Error_Code = -2147219486
                Error_Message = "Index is out of range: 1-" & FireCalcRPoints & "."
                Error_Source = "Property: Fire_Ri"
            Else
                If Fire.Ri Is Nothing Then
                    Fire_Ri = 0
                Else
                    ' Fire.Ri is read at Index, so it must hold a slot at FireCalcRPoints; with
                    ' the reset value 3, indexes 1 to 3 pass the bound check.
                    Fire_Ri = Fire.Ri(Index)
                End If
            End If
        End Get
    End Property
    <ComVisible(True)>
    Public ReadOnly Property FibreMaxSupMom() As Single
        Get
            ' A fibre result held in modGLB; this class reads it but never writes it.
            FibreMaxSupMom = modGLB.FibreMaxSupMom
        End Get
    End Property
    <ComVisible(True)>
    Public ReadOnly Property Max_mom() As Single
        Get
            Max_mom = modGLB.Max_mom
        End Get
    End Property
    <ComVisible(True)>
    Public ReadOnly Property Fire_UF2() As Single
        Get
            ' fire and Fire are the same name, since VB ignores case; the value is the shared fire
            ' result.
            Fire_UF2 = fire.UF2
        End Get
    End Property
    <ComVisible(True)>
    Public ReadOnly Property FibreMaxSpanLoc() As Single
        Get
            FibreMaxSpanLoc = modGLB.FibreMaxSpanLoc
        End Get
    End Property
    <ComVisible(True)>
    Public ReadOnly Property FibreMaxSpanMom() As Single
        Get
            FibreMaxSpanMom = modGLB.FibreMaxSpanMom
        End Get
    End Property
    <ComVisible(True)>
    Public ReadOnly Property Min_mom() As Single
        Get
            Min_mom = modGLB.Min_mom
        End Get
    End Property
    <ComVisible(True)>
    Public ReadOnly Property Fire_UF1() As Single
        Get
            Fire_UF1 = fire.UF1
        End Get
    End Property
    <ComVisible(True)>
    Public ReadOnly Property FibreForceinSteelDeck() As Single
        Get
            FibreForceinSteelDeck = modGLB.FibreForceinSteelDeck
        End Get
    End Property
    <ComVisible(True)>
    Public ReadOnly Property FibreAppliedShear() As Single
        Get
            FibreAppliedShear = modGLB.FibreAppliedShear
        End Get
    End Property
    <ComVisible(True)>
    Public ReadOnly Property FibreShearBondCapacity() As Single
        Get
            FibreShearBondCapacity = modGLB.FibreShearBondCapacity
        End Get
    End Property

    <ComVisible(True)>
    Public ReadOnly Property FibreBondUnityFactor() As Single
        Get
            FibreBondUnityFactor = modGLB.FibreBondUnityFactor
        End Get
    End Property

#End Region
#Region "Non Matching Methods/Properties "



    <ComVisible(True)>
    Public Property typeofdeck() As Integer
        Get
            typeofdeck = lTypeOfDeck
        End Get
        Set(ByVal Value As Integer)
            ' An invalid value keeps the previous one and sets the error. Any assignment, valid or
            ' not, first clears the earlier error.
            ClearErrorProps()
            If Value = 0 Or Value = 1 Or Value = 2 Then
                ' lTypeOfDeck is the ltypeofdeck field, because VB names ignore case. Only a valid
                ' value reaches it.
                lTypeOfDeck = Value
            Else
                ' The valid values map, in order, to the names in the message: 0 Deep, 1 Shallow,
                ' 2 CF100.
                Error_Code = -2147219484
                Error_Message = "Valid values for typeofdeck property are: 0,1,2 " &
                                                                              "(Deep, Shallow, CF100)."
                Error_Source = "Property: typeofdeck"
            End If
        End Set
    End Property

    <ComVisible(True)>
    Public Property conType() As Short
        Get
            conType = lcontype
        End Get
        Set(ByVal Value As Short)
            ' No range check: any Short is stored here and later copied to modGLB.conType.
            lcontype = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property FBond_Lim() As Single
        Get
            FBond_Lim = lFBond_Lim
        End Get
        Set(ByVal Value As Single)
            lFBond_Lim = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property pdlim() As Single
        Get
            pdlim = lpdlim
        End Get
        Set(ByVal Value As Single)
            lpdlim = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property spanType() As Integer
        Get
            spanType = lspanType
        End Get
        Set(ByVal Value As Integer)
            ' Accepts only 1, 2 or 3. analyse later rewrites span2 from this value.
            ClearErrorProps()
            If Value = 1 Or Value = 2 Or Value = 3 Then
                lspanType = Value
            Else
                ' slab_reinfType reports this same code, so Error_Source is needed to tell the two
                ' failures apart.
                Error_Code = -2147219481
                Error_Message = "Valid values for spanType property are: 1,2,3 " &
                                                                              "(Single, DoubleOrContinuous, Multiple)."
                Error_Source = "Property: spanType"
            End If
        End Set
    End Property

    <ComVisible(True)>
    Public Property span() As Single
        Get
            ' Also read by L and noSpans through this property, so those derived values follow
            ' span immediately.
            span = lspan
        End Get
        Set(ByVal Value As Single)
            lspan = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property span1() As Single
        Get
            ' With spanType 3, analyse copies this value into span2 on every run.
            span1 = lSPan1
        End Get
        Set(ByVal Value As Single)
            lSPan1 = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property span2() As Single
        Get
            ' analyse sets span2 to 0 for spanType 1 and to span1 for spanType 3, so a value set
            ' here is kept only with spanType 2.
            span2 = lspan2
        End Get
        Set(ByVal Value As Single)
            lspan2 = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property propWidth() As Single
        Get
            propWidth = lpropWidth
        End Get
        Set(ByVal Value As Single)
            lpropWidth = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property supwidth() As Single
        Get
            supwidth = lsupwidth
        End Get
        Set(ByVal Value As Single)
            lsupwidth = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only to COM callers. analyse overwrites it from the load counter, and reset sets it to
    ''' 0.
    ''' </summary>
    Public Property NUMALL() As Single
        Get
            NUMALL = modglb.NUMALL
        End Get
        Friend Set(ByVal Value As Single)
            modglb.NUMALL = Value
        End Set
    End Property

    Public Property NUMALR() As Single
        Get
            ' Counts ALR rows as of the last analyse: after two addPerpendicularLoad calls and one
            ' analyse it is 4, as each call writes two rows.
            NUMALR = modglb.NUMALR
        End Get
        Friend Set(ByVal Value As Single)
            modglb.NUMALR = Value
        End Set
    End Property

    Public Property curVersion() As Integer
        Get
            curVersion = lcurVersion
        End Get
        Set(ByVal Value As Integer)
            ClearErrorProps()
            ' Accepts 0 to 5 and 99. Any other value keeps the previous one and sets the error.
            If (Value >= 0 And Value <= 5) Or Value = 99 Then
                ' The accepted value reaches modGLB.curVersion only when SetGlobalsFromProps
                ' copies it.
                lcurVersion = Value
            Else
                Error_Code = -2147219479
                Error_Message = "Valid values for curVersion property are: 0,1,2,3,4,5,99 " &
                                                                              "(DALREBEX, BriveZa, Obtaro, DALREBEX_DeepDeckOnly, WELTATRO, ElmeTro, None)."
                Error_Source = "Property: curVersion"
            End If
        End Set
    End Property

    <ComVisible(True)>
    Public ReadOnly Property L() As Single
        Get
            ' Divides the span input equally between props: span 6000 with deck_Prop 1 gives 3000.
            ' It reads the buffered properties, not the globals.
            L = span / (deck_Prop + 1)
        End Get
    End Property

    'NS

    <ComVisible(True)>
    Public ReadOnly Property Va1() As Single
        Get
            ' Mixes sources: CS.Va is the shared construction-stage result, while
            ' deck_simplySupported is the buffered input. With two or more spans and the flag
            ' False, the value is halved.
            If noSpans >= 2 Then
                If deck_simplySupported Then
                    Va1 = CS.Va
                Else
                    Va1 = CS.Va / 2
                End If
            Else
                ' With fewer than two spans, CS.Va is returned whole whatever the support flag:
                ' deck_Prop 0 with spanType 1 gives one span.
                Va1 = CS.Va
            End If

        End Get
    End Property

    <ComVisible(True)>
    Public ReadOnly Property Va3() As Single
        Get
            ' Half of CS.VaW when there is more than one span, otherwise 0.
            If noSpans > 1 Then
                Va3 = CS.VaW / 2
            Else
                Va3 = 0
            End If

        End Get
    End Property

    <ComVisible(True)>
    Public ReadOnly Property noSpans() As Single
        Get
            ' Example: spanType 2 with deck_Prop 1 gives (1 + 1) × 2 = 4. spanType 3 multiplies by
            ' 3.
            noSpans = (deck_Prop + 1) * spanType
        End Get
    End Property

#End Region

#Region "Bar Methods/Properties "

    <ComVisible(True)>
    Public Property bar_a() As Single
        Get
            bar_a = lbar_a
        End Get
        Set(ByVal Value As Single)
            lbar_a = Value
        End Set
    End Property

    <ComVisible(True)>
    Public ReadOnly Property bar_Area_transv_reinf_concentr_load() As Single
        Get
            ' The buffered lbar_Area_transv_reinf_concentr_load plays no part here: this read-only
            ' property returns the shared Bar result.
            bar_Area_transv_reinf_concentr_load = modGLB.Bar.Area_transv_reinf_concentr_load
        End Get
    End Property

    <ComVisible(True)>
    Public Property bar_apm() As Single
        Get
            bar_apm = lbar_apm
        End Get
        Set(ByVal Value As Single)
            lbar_apm = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property bar_dia() As Single
        Get
            bar_dia = lbar_dia
        End Get
        Set(ByVal Value As Single)
            lbar_dia = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property bar_py() As Single
        Get
            bar_py = lbar_py
        End Get
        Set(ByVal Value As Single)
            lbar_py = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property bar_yr() As Single
        Get
            bar_yr = lbar_yr
        End Get
        Set(ByVal Value As Single)
            lbar_yr = Value
        End Set
    End Property

#End Region

#Region "Punch Methods/Properties"

    Public Property punch_ds() As Single
        Get
            ' Punch results live in modGLB.Punch. The Friend setters let only this assembly write
            ' them, and reset sets each of the eight fields read here to 0 or "".
            punch_ds = modGLB.Punch.ds
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Punch.ds = Value
        End Set
    End Property
    Public Property punch_W_total() As Single
        Get
            punch_W_total = modGLB.Punch.W_total
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Punch.W_total = Value
        End Set
    End Property
    Public Property punch_VS() As Single
        Get
            punch_VS = modGLB.Punch.VS
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Punch.VS = Value
        End Set
    End Property

    Public Property punch_shearA() As Single
        Get
            punch_shearA = modGLB.Punch.shearA
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Punch.shearA = Value
        End Set
    End Property

    Public Property punch_failLoad() As String
        Get
            punch_failLoad = modGLB.Punch.failLoad
        End Get
        Friend Set(ByVal Value As String)
            modGLB.Punch.failLoad = Value
        End Set
    End Property
    Public Property punch_loadType() As Integer
        Get
            punch_loadType = modGLB.Punch.loadType
        End Get
        Friend Set(ByVal Value As Integer)
            modGLB.Punch.loadType = Value
        End Set
    End Property
    Public Property punch_punchVMax() As Single
        Get
            punch_punchVMax = modGLB.Punch.punchVMax
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Punch.punchVMax = Value
        End Set
    End Property
    Public Property punch_punchVdes() As Single
        Get
            punch_punchVdes = modGLB.Punch.punchVdes
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Punch.punchVdes = Value
        End Set
    End Property

    <ComVisible(True)>
    Public ReadOnly Property Punch_nu_Rdmax() As Single
        Get
            ' These come from the Eurocode intermediate results, not from modGLB.Punch. The
            ' punch_* members above do not hold these values.
            Punch_nu_Rdmax = rslt_intermediate.EC_NS_slab_Punch_shear.nu_Rdmax
        End Get
    End Property

    <ComVisible(True)>
    Public ReadOnly Property Punch_nu_Rdc() As Single
        Get
            Punch_nu_Rdc = rslt_intermediate.EC_NS_slab_Punch_shear.nu_Rdc
        End Get
    End Property
    <ComVisible(True)>
    Public ReadOnly Property Punch_ShearA_conc() As Single
        Get
            Punch_ShearA_conc = rslt_intermediate.EC_NS_slab_Punch_shear.ShearA_conc
        End Get
    End Property
    <ComVisible(True)>
    Public ReadOnly Property Punch_ShearA_control() As Single
        Get
            Punch_ShearA_control = rslt_intermediate.EC_NS_slab_Punch_shear.ShearA_control
        End Get
    End Property

#End Region

#Region "Vertical Shear Methods/Properties (EC)"

    <ComVisible(True)>
    Public ReadOnly Property VertShear_nu_min() As Single
        Get
            ' Eurocode shear-resistance intermediates held in rslt_intermediate; this class reads
            ' them but neither writes nor resets them.
            VertShear_nu_min = rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.nu_min
        End Get
    End Property

    <ComVisible(True)>
    Public ReadOnly Property VertShear_bw() As Single
        Get
            VertShear_bw = rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.bw
        End Get
    End Property

    <ComVisible(True)>
    Public ReadOnly Property VertShear_C_Rdc() As Single
        Get
            VertShear_C_Rdc = rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.C_Rdc
        End Get
    End Property

    <ComVisible(True)>
    Public ReadOnly Property VertShear_k() As Single
        Get
            VertShear_k = rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.k
        End Get
    End Property

    <ComVisible(True)>
    Public ReadOnly Property VertShear_rho_l() As Single
        Get
            VertShear_rho_l = rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.rho_l
        End Get
    End Property

    <ComVisible(True)>
    Public ReadOnly Property VertShear_dp() As Single
        Get
            ' Reads the dp_mm field of the shared intermediate result.
            VertShear_dp = rslt_intermediate.EC_NS_slab_Shear_resist_Cross_section.dp_mm
        End Get
    End Property

#End Region

#Region "Deck Methods/Properties"

    <ComVisible(True)>
    Public Property deck_ap() As Single
        Get
            deck_ap = ldeck_ap
        End Get
        Set(ByVal Value As Single)
            ldeck_ap = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property deck_ape() As Single
        Get
            deck_ape = ldeck_ape
        End Get
        Set(ByVal Value As Single)
            ldeck_ape = Value
        End Set
    End Property
    Public Property deck_br() As Single
        Get
            ' Deck results in modGLB.Deck; reset zeroes each field read by these Friend-set
            ' properties, from br through z.
            deck_br = modGLB.Deck.br
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Deck.br = Value
        End Set
    End Property

    Public Property deck_class() As Single
        Get
            ' Reads Deck.class_Renamed as a Single, unlike slab_class, which is text.
            deck_class = modGLB.Deck.class_Renamed
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Deck.class_Renamed = Value
        End Set
    End Property

    Public Property deck_clearSpan() As Single
        Get
            deck_clearSpan = modGLB.Deck.clearSpan
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Deck.clearSpan = Value
        End Set
    End Property

    Public Property deck_db() As Single
        Get
            deck_db = modGLB.Deck.db
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Deck.db = Value
        End Set
    End Property

    Public Property deck_dc() As Single
        Get
            deck_dc = modGLB.Deck.dc
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Deck.dc = Value
        End Set
    End Property

    Public Property deck_dd() As Single
        Get
            deck_dd = modGLB.Deck.dd
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Deck.dd = Value
        End Set
    End Property

    Public Property deck_ds_m() As Single
        Get
            deck_ds_m = modGLB.Deck.ds_M
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Deck.ds_M = Value
        End Set
    End Property

    Public Property deck_ds_V() As Single
        Get
            deck_ds_V = modGLB.Deck.ds_V
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Deck.ds_V = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_Em() As Single
        Get
            deck_Em = ldeck_Em
        End Get
        Set(ByVal Value As Single)
            ldeck_Em = Value
        End Set
    End Property

    Public Property deck_Fbar() As Single
        Get
            deck_Fbar = modGLB.Deck.Fbar
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Deck.Fbar = Value
        End Set
    End Property

    Public Property deck_Fcon() As Single
        Get
            deck_Fcon = modGLB.Deck.Fcon
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Deck.Fcon = Value
        End Set
    End Property

    Public Property deck_fdeck() As Single
        Get
            deck_fdeck = modGLB.Deck.fdeck
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Deck.fdeck = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_h() As Single
        Get
            deck_h = ldeck_h
        End Get
        Set(ByVal Value As Single)
            ldeck_h = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_Ix() As Single
        Get
            deck_Ix = ldeck_Ix
        End Get
        Set(ByVal Value As Single)
            ldeck_Ix = Value
        End Set
    End Property

    Public Property deck_Ix_dyn() As Single
        Get
            deck_Ix_dyn = modGLB.Deck.Ix_dyn
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Deck.Ix_dyn = Value
        End Set
    End Property

    Public Property deck_Ix_Long() As Single
        Get
            deck_Ix_Long = modGLB.Deck.Ix_Long
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Deck.Ix_Long = Value
        End Set
    End Property

    Public Property deck_Ix_mean() As Single
        Get
            deck_Ix_mean = modGLB.Deck.Ix_mean
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Deck.Ix_mean = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_Kr() As Single
        Get
            deck_Kr = ldeck_Kr
        End Get
        Set(ByVal Value As Single)
            ldeck_Kr = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_Mr() As Single
        Get
            deck_Mr = ldeck_Mr
        End Get
        Set(ByVal Value As Single)
            ldeck_Mr = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_EIhog_k() As Single
        Get
            deck_EIhog_k = ldeck_EIhog_k
        End Get
        Set(ByVal Value As Single)
            ldeck_EIhog_k = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_EIhog_m() As Single
        Get
            deck_EIhog_m = ldeck_EIhog_m
        End Get
        Set(ByVal Value As Single)
            ldeck_EIhog_m = Value
        End Set
    End Property


    Public Property deck_leff() As Single
        Get
            deck_leff = modGLB.Deck.leff
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Deck.leff = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_MrN() As Single
        Get
            deck_MrN = ldeck_MrN
        End Get
        Set(ByVal Value As Single)
            ldeck_MrN = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_MrP() As Single
        Get
            deck_MrP = ldeck_MrP
        End Get
        Set(ByVal Value As Single)
            ldeck_MrP = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_Prop() As Single
        Get
            ' Number of props. L divides span into deck_Prop + 1 equal parts, and noSpans
            ' multiplies deck_Prop + 1 by spanType; example: deck_Prop 2 with spanType 1 gives 3
            ' spans.
            deck_Prop = ldeck_Prop
        End Get
        Set(ByVal Value As Single)
            ldeck_Prop = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property deck_Pw() As Single
        Get
            deck_Pw = ldeck_Pw
        End Get
        Set(ByVal Value As Single)
            ldeck_Pw = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_py() As Single
        Get
            deck_py = ldeck_py
        End Get
        Set(ByVal Value As Single)
            ldeck_py = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_pyR() As Single
        Get
            deck_pyR = ldeck_pyR
        End Get
        Set(ByVal Value As Single)
            ldeck_pyR = Value
        End Set
    End Property

    Public Property deck_rho() As Single
        Get
            deck_rho = modGLB.Deck.rho
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Deck.rho = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_shutter() As Boolean
        Get
            deck_shutter = ldeck_shutter
        End Get
        Set(ByVal Value As Boolean)
            ldeck_shutter = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_simplySupported() As Boolean
        Get
            deck_simplySupported = ldeck_simplySupported
        End Get
        Set(ByVal Value As Boolean)
            ldeck_simplySupported = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_st() As Single
        Get
            deck_st = ldeck_st
        End Get
        Set(ByVal Value As Single)
            ldeck_st = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_t() As Single
        Get
            deck_t = ldeck_t
        End Get
        Set(ByVal Value As Single)
            ldeck_t = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_tauuRD() As Single
        Get
            deck_tauuRD = ldeck_tauuRD
        End Get
        Set(ByVal Value As Single)
            ' Copied to Deck.tau, not to a field named tauuRD.
            ldeck_tauuRD = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_tn() As Single
        Get
            deck_tn = ldeck_tn
        End Get
        Set(ByVal Value As Single)
            ldeck_tn = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_wcr() As Single
        Get
            deck_wcr = ldeck_wcr
        End Get
        Set(ByVal Value As Single)
            ldeck_wcr = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_wt() As Single
        Get
            deck_wt = ldeck_wt
        End Get
        Set(ByVal Value As Single)
            ldeck_wt = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_wtr() As Single
        Get
            deck_wtr = ldeck_wtr
        End Get
        Set(ByVal Value As Single)
            ldeck_wtr = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_yp() As Single
        Get
            deck_yp = ldeck_yp
        End Get
        Set(ByVal Value As Single)
            ldeck_yp = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_PNA() As Single
        Get
            deck_PNA = ldeck_PNA
        End Get
        Set(ByVal Value As Single)
            ldeck_PNA = Value
        End Set
    End Property

    Public Property deck_z() As Single
        Get
            deck_z = modGLB.Deck.z
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Deck.z = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property deck_bearingW() As Single
        Get
            deck_bearingW = ldeck_bearingW
        End Get
        Set(ByVal Value As Single)
            ldeck_bearingW = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property deck_intRadius() As Single
        Get
            deck_intRadius = ldeck_intRadius
        End Get
        Set(ByVal Value As Single)
            ldeck_intRadius = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_MfRd() As Single
        Get
            deck_MfRd = ldeck_MfRd
        End Get
        Set(ByVal Value As Single)
            ldeck_MfRd = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_MplRd() As Single
        Get
            deck_MplRd = ldeck_MplRd
        End Get
        Set(ByVal Value As Single)
            ldeck_MplRd = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property deck_FibreDataRefYield() As Single
        Get
            deck_FibreDataRefYield = ldeck_FibreDataRefYield
        End Get
        Set(ByVal Value As Single)
            ldeck_FibreDataRefYield = Value
        End Set
    End Property

#End Region

#Region "Slab Methods/Properties"

    <ComVisible(True)>
    Public Property slab_alpha() As Single
        Get
            slab_alpha = lSlab_alpha
        End Get
        Set(ByVal Value As Single)
            lSlab_alpha = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property slab_class() As String
        Get
            slab_class = lslab_class
        End Get
        Set(ByVal Value As String)
            ' Any text is stored without checks; reset restores "C30".
            lSlab_class = Value
        End Set
    End Property

    Public Property slab_clearSpan() As Single
        Get
            ' Slab results; reset zeroes clearSpan, Ix_mean, Ixu, Ixc, Leff and vcd. CalcGraphics
            ' reads Slab.clearSpan and Slab.Leff as its span lengths.
            slab_clearSpan = modGLB.Slab.clearSpan
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Slab.clearSpan = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property slab_fck() As Single
        Get
            slab_fck = lSlab_fck
        End Get
        Set(ByVal Value As Single)
            lSlab_fck = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property slab_fcu() As Single
        Get
            slab_fcu = lSlab_fcu
        End Get
        Set(ByVal Value As Single)
            lSlab_fcu = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property slab_h() As Single
        Get
            slab_h = lSlab_h
        End Get
        Set(ByVal Value As Single)
            lSlab_h = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property slab_hs() As Single
        Get
            slab_hs = lSlab_hs
        End Get
        Set(ByVal Value As Single)
            lSlab_hs = Value
        End Set
    End Property

    Public Property slab_Ix_mean() As Single
        Get
            slab_Ix_mean = modGLB.Slab.Ix_mean
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Slab.Ix_mean = Value
        End Set
    End Property

    Public Property slab_Ixu() As Single
        Get
            slab_Ixu = modGLB.Slab.Ixu
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Slab.Ixu = Value
        End Set
    End Property

    Public Property slab_Ixc() As Single
        Get
            slab_Ixc = modGLB.Slab.Ixc
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Slab.Ixc = Value
        End Set
    End Property

    Public Property slab_Leff() As Single
        Get
            slab_Leff = modGLB.Slab.Leff
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Slab.Leff = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property slab_reinfType() As Integer
        Get
            slab_reinfType = lSlab_reinfType
        End Get
        Set(ByVal Value As Integer)
            ClearErrorProps()
            ' Accepts only 0 or 1. Any other value keeps the previous one and sets the error.
            If Value = 0 Or Value = 1 Then
                ' Copied to Slab.reinfType by SetGlobalsFromProps.
                lSlab_reinfType = Value
            Else
                Error_Code = -2147219481
                Error_Message = "Valid values for slab_reinfType property are: 0,1 (Fibre, Mesh)."
                Error_Source = "Property: slab_reinfType"
            End If
        End Set
    End Property

    <ComVisible(True)>
    Public Property slab_rhoD() As Single
        Get
            slab_rhoD = lSlab_rhoD
        End Get
        Set(ByVal Value As Single)
            lSlab_rhoD = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property slab_RhoS() As Single
        Get
            slab_RhoS = lSlab_RhoS
        End Get
        Set(ByVal Value As Single)
            lSlab_RhoS = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property slab_rhoW() As Single
        Get
            slab_rhoW = lSlab_rhoW
        End Get
        Set(ByVal Value As Single)
            lSlab_rhoW = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property slab_type() As Single
        Get
            slab_type = lSlab_type
        End Get
        Set(ByVal Value As Single)
            lSlab_type = Value
        End Set
    End Property

    Public Property slab_vcd() As Single
        Get
            slab_vcd = modGLB.Slab.vcd
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Slab.vcd = Value
        End Set
    End Property

#End Region

#Region "Fire Methods/Properties"

    Public Property fire_clearSpan() As Single
        Get
            ' Fire results; reset zeroes each field these Friend-set properties read, from
            ' clearSpan through upLift.
            fire_clearSpan = modGLB.Fire.clearSpan
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Fire.clearSpan = Value
        End Set
    End Property

    Public Property fire_FIL1() As Single
        Get
            fire_FIL1 = modGLB.Fire.FIL1
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Fire.FIL1 = Value
        End Set
    End Property

    Public Property fire_FIL2() As Single
        Get
            fire_FIL2 = modGLB.Fire.FIL2
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Fire.FIL2 = Value
        End Set
    End Property

    Public Property fire_Leff() As Single
        Get
            fire_Leff = modGLB.Fire.leff
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Fire.leff = Value
        End Set
    End Property

    Public Property fire_Ma() As Single
        Get
            fire_Ma = modGLB.Fire.Ma
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Fire.Ma = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property fire_Meth() As Single
        Get
            ' reset default 2; copied to Fire.Meth by SetGlobalsFromProps.
            fire_Meth = lfire_Meth
        End Get
        Set(ByVal Value As Single)
            lfire_Meth = Value
        End Set
    End Property

    Public Property fire_Mhog() As Single
        Get
            fire_Mhog = modGLB.Fire.Mhog
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Fire.Mhog = Value
        End Set
    End Property

    Public Property fire_MposMax() As Single
        Get
            fire_MposMax = modGLB.Fire.MposMax
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Fire.MposMax = Value
        End Set
    End Property

    Public Property fire_Mr() As Single
        Get
            fire_Mr = modGLB.Fire.Mr
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Fire.Mr = Value
        End Set
    End Property

    Public Property fire_Msag() As Single
        Get
            fire_Msag = modGLB.Fire.Msag
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Fire.Msag = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property fire_prd() As Single
        Get
            ' Copied to Fire.prd. analyse compares the copies: prd 60 with prdmax 90 sets
            ' Fibre.Flag True, and prd 120 with prdmax 90 sets it False.
            fire_prd = lfire_prd
        End Get
        Set(ByVal Value As Single)
            lfire_prd = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property fire_prdmax() As Single
        Get
            fire_prdmax = lfire_prdmax
        End Get
        Set(ByVal Value As Single)
            lfire_prdmax = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property fire_Pro() As Single
        Get
            fire_Pro = lfire_Pro
        End Get
        Set(ByVal Value As Single)
            lfire_Pro = Value
        End Set
    End Property

    Public Property fire_SLW() As Single
        Get
            fire_SLW = modGLB.Fire.SLW
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Fire.SLW = Value
        End Set
    End Property


    Public Property fire_upLift() As Single
        Get
            fire_upLift = modGLB.Fire.upLift
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Fire.upLift = Value
        End Set
    End Property

    <ComVisible(True)>
    Public ReadOnly Property Out_fibre() As Boolean
        Get
            ' Set False by reset; this class reads it but does not set it True.
            Out_fibre = modGLB.Out_fibre
        End Get
    End Property
    <ComVisible(True)>
    Public ReadOnly Property OutputBendingDeflectionTable() As Boolean
        Get
            OutputBendingDeflectionTable = modGLB.OutputBendingDeflectionTable
        End Get
    End Property

#End Region

#Region "Mesh Methods/Properties"

    <ComVisible(True)>
    Public Property mesh_A() As Single
        Get
            mesh_A = lmesh_A
        End Get
        Set(ByVal Value As Single)
            lmesh_A = Value
        End Set
    End Property

    <ComVisible(True)>
    Public ReadOnly Property mesh_msgDisplay() As Boolean
        Get
            ' Set False by reset; this class never sets it True.
            mesh_msgDisplay = modGLB.Mesh.msgDisplay
        End Get
    End Property


    <ComVisible(True)>
    Public Property mesh_cover() As Single
        Get
            mesh_cover = lmesh_cover
        End Get
        Set(ByVal Value As Single)
            lmesh_cover = Value
        End Set
    End Property

    Public Property mesh_dia() As Single
        Get
            ' Calculated mesh diameter; reset sets Mesh.dia to 0.
            mesh_dia = modGLB.Mesh.dia
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Mesh.dia = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property mesh_py() As Single
        Get
            mesh_py = lMesh_py
        End Get
        Set(ByVal Value As Single)
            lMesh_py = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property mesh_type() As String
        Get
            ' An empty string asks analyse for a calculated mesh; calculateMesh then stores "A142"
            ' back through this property.
            mesh_type = lmesh_type
        End Get
        Set(ByVal Value As String)
            lmesh_type = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property mesh_layer() As Integer
        Get
            mesh_layer = lmesh_layer
        End Get
        Set(ByVal Value As Integer)
            lmesh_layer = Value
        End Set
    End Property

#End Region

#Region "Stud Methods/Properties"

    <ComVisible(True)>
    Public Property stud_dia() As Single
        Get
            stud_dia = lstud_dia
        End Get
        Set(ByVal Value As Single)
            lstud_dia = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property stud_no() As Short
        Get
            ' A Short, so a count above 32767 cannot be passed; copied to Stud.No.
            stud_no = lstud_no
        End Get
        Set(ByVal Value As Short)
            lstud_no = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property stud_use() As Boolean
        Get
            stud_use = lstud_use
        End Get
        Set(ByVal Value As Boolean)
            lstud_use = Value
        End Set
    End Property

    Public Property stud_pa1() As Single
        Get
            stud_pa1 = modGLB.Stud.pa1
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Stud.pa1 = Value
        End Set
    End Property

    Public Property stud_pa2() As Single
        Get
            stud_pa2 = modGLB.Stud.pa2
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Stud.pa2 = Value
        End Set
    End Property


    Public Property stud_pa() As Single
        Get
            stud_pa = modGLB.Stud.pa
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Stud.pa = Value
        End Set
    End Property

#End Region

#Region "Load Methods/Properties"

    <ComVisible(True)>
    Public Property lLoad_ilo() As Single
        Get
            ' The load inputs in this region are copied one to one into lLoad fields of the same
            ' name by SetGlobalsFromProps.
            lLoad_ilo = llLoad_ilo
        End Get
        Set(ByVal Value As Single)
            llLoad_ilo = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property lLoad_ilp() As Single
        Get
            lLoad_ilp = llLoad_ilp
        End Get
        Set(ByVal Value As Single)
            llLoad_ilp = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property lLoad_scs() As Single
        Get
            lLoad_scs = llLoad_scs
        End Get
        Set(ByVal Value As Single)
            llLoad_scs = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property lLoad_sfi() As Single
        Get
            lLoad_sfi = llLoad_sfi
        End Get
        Set(ByVal Value As Single)
            llLoad_sfi = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property lLoad_ilc() As Single
        Get
            ' The getter returns the global lLoad.ilc, but the setter writes the buffered field. A
            ' value set here reads back only after SetGlobalsFromProps has copied it.
            lLoad_ilc = modGLB.lLoad.ilc
        End Get
        Set(ByVal Value As Single)
            llLoad_ilc = Value
        End Set
    End Property

    Public Property lLoad_dlc() As Single
        Get
            ' Load results in modGLB.lLoad; reset zeroes each one read by these Friend-set
            ' properties.
            lLoad_dlc = modGLB.lLoad.dlc
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.lLoad.dlc = Value
        End Set
    End Property

    Public Property lLoad_dlcp() As Single
        Get
            lLoad_dlcp = modGLB.lLoad.dlcp
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.lLoad.dlcp = Value
        End Set
    End Property
    Public Property lLoad_dlcD() As Single
        Get
            lLoad_dlcD = modGLB.lLoad.dlcD
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.lLoad.dlcD = Value
        End Set
    End Property
    Public Property lLoad_dlcW() As Single
        Get
            lLoad_dlcW = modGLB.lLoad.dlcW
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.lLoad.dlcW = Value
        End Set
    End Property

    Public Property lLoad_dld() As Single
        Get
            lLoad_dld = modGLB.lLoad.dld
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.lLoad.dld = Value
        End Set
    End Property


    <ComVisible(True)>
    Public Property lLoad_NFL() As Single
        Get
            lLoad_NFL = llLoad_NFL
        End Get
        Set(ByVal Value As Single)
            llLoad_NFL = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property lLoad_cdL() As Single
        Get
            lLoad_cdL = llLoad_cdL
        End Get
        Set(ByVal Value As Single)
            llLoad_cdL = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property lLoad_idL() As Single
        Get
            lLoad_idL = llLoad_idL
        End Get
        Set(ByVal Value As Single)
            llLoad_idL = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property lLoad_tdL() As Single
        Get
            lLoad_tdL = llLoad_tdL
        End Get
        Set(ByVal Value As Single)
            llLoad_tdL = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property lLoad_cdLA() As Single
        Get
            lLoad_cdLA = llLoad_cdLA
        End Get
        Set(ByVal Value As Single)
            llLoad_cdLA = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property lLoad_idLA() As Single
        Get
            lLoad_idLA = llLoad_idLA

        End Get
        Set(ByVal Value As Single)
            llLoad_idLA = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property lLoad_tdLA() As Single
        Get
            lLoad_tdLA = llLoad_tdLA
        End Get
        Set(ByVal Value As Single)
            llLoad_tdLA = Value
        End Set
    End Property
    Public Property lLoad_ssd() As Single
        Get
            lLoad_ssd = modGLB.lLoad.ssd
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.lLoad.ssd = Value
        End Set
    End Property
    Public Property lLoad_reinft() As Single
        Get
            lLoad_reinft = modGLB.lLoad.reinft

        End Get
        Friend Set(ByVal Value As Single)
            modGLB.lLoad.reinft = Value
        End Set
    End Property

    Public Property Fire_ilo() As Single
        Get
            ' Fire.ilo and Fire.ilp are results, zeroed by reset, not copies of lLoad_ilo and
            ' lLoad_ilp.
            Fire_ilo = modGLB.Fire.ilo
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Fire.ilo = Value
        End Set
    End Property
    Public Property Fire_ilp() As Single
        Get
            Fire_ilp = modGLB.Fire.ilp
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Fire.ilp = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property lLoad_cdLnP() As Single
        Get
            lLoad_cdLnP = llLoad_cdLnP

        End Get
        Set(ByVal Value As Single)
            llLoad_cdLnP = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property lLoad_cdLAnP() As Single
        Get
            lLoad_cdLAnP = llLoad_cdLAnP
        End Get
        Set(ByVal Value As Single)
            llLoad_cdLAnP = Value
        End Set
    End Property
    Public Property lLoad_cdLnPcrit() As Single
        Get
            lLoad_cdLnPcrit = modGLB.lLoad.cdLnPcrit
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.lLoad.cdLnPcrit = Value
        End Set
    End Property
    Public Property lLoad_cdLPcrit() As Single
        Get
            lLoad_cdLPcrit = modGLB.lLoad.cdLPcrit
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.lLoad.cdLPcrit = Value
        End Set
    End Property

#End Region

#Region "UKPSF Methods/Properties"

    <ComVisible(True)>
    Public Property psf_dead() As Single
        Get
            ' UK partial factors, copied to UKpsf.dead, Fire, live and sdead; reset sets all four
            ' inputs to 0.
            psf_dead = lpsf_dead
        End Get
        Set(ByVal Value As Single)
            lpsf_dead = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property psf_FIRE() As Single
        Get
            psf_FIRE = lpsf_FIRE
        End Get
        Set(ByVal Value As Single)
            lpsf_FIRE = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property psf_live() As Single
        Get
            psf_live = lpsf_live
        End Get
        Set(ByVal Value As Single)
            lpsf_live = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property psf_sdead() As Single
        Get
            psf_sdead = lpsf_sdead
        End Get
        Set(ByVal Value As Single)
            lpsf_sdead = Value
        End Set
    End Property

#End Region

#Region "Europsf Methods/Properties"

    <ComVisible(True)>
    Public Property Europsf_gamma_G() As Single
        Get
            ' Eurocode partial factors, copied to Europsf under shorter names: gamma_G to gamg,
            ' gamma_Q to gamq, gamma_M0 to gamm0, and so on.
            Europsf_gamma_G = lEuropsf_gamma_G
        End Get
        Set(ByVal Value As Single)
            lEuropsf_gamma_G = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property Europsf_gamma_Q() As Single
        Get
            Europsf_gamma_Q = lEuropsf_gamma_Q
        End Get
        Set(ByVal Value As Single)
            lEuropsf_gamma_Q = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property Europsf_gamma_M0() As Single
        Get
            Europsf_gamma_M0 = lEuropsf_gamma_M0
        End Get
        Set(ByVal Value As Single)
            lEuropsf_gamma_M0 = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property Europsf_gamma_M1() As Single
        Get
            Europsf_gamma_M1 = lEuropsf_gamma_M1
        End Get
        Set(ByVal Value As Single)
            lEuropsf_gamma_M1 = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property Europsf_gamma_C() As Single
        Get
            Europsf_gamma_C = lEuropsf_gamma_C
        End Get
        Set(ByVal Value As Single)
            lEuropsf_gamma_C = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property Europsf_gamma_S() As Single
        Get
            Europsf_gamma_S = lEuropsf_gamma_S
        End Get
        Set(ByVal Value As Single)
            lEuropsf_gamma_S = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property Europsf_gamma_VS() As Single
        Get
            Europsf_gamma_VS = lEuropsf_gamma_VS
        End Get
        Set(ByVal Value As Single)
            lEuropsf_gamma_VS = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property Europsf_xi() As Single
        Get
            Europsf_xi = lEuropsf_xi
        End Get
        Set(ByVal Value As Single)
            lEuropsf_xi = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property Europsf_psi0() As Single
        Get
            Europsf_psi0 = lEuropsf_psi0
        End Get
        Set(ByVal Value As Single)
            lEuropsf_psi0 = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property Europsf_psi1() As Single
        Get
            Europsf_psi1 = lEuropsf_psi1
        End Get
        Set(ByVal Value As Single)
            lEuropsf_psi1 = Value
        End Set
    End Property
    <ComVisible(True)>
    Public Property Europsf_psi2() As Single
        Get
            Europsf_psi2 = lEuropsf_psi2
        End Get
        Set(ByVal Value As Single)
            lEuropsf_psi2 = Value
        End Set
    End Property

#End Region

#Region "UFS Methods/Properties"

    Public Property ufs_cs() As Single
        Get
            ' Each ufs_* property reads one field of modGLB.ufs and has a Friend setter, so COM
            ' callers only read these results.
            ufs_cs = modGLB.ufs.cs
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.cs = Value
        End Set
    End Property

    Public Property ufs_ns() As Single
        Get
            ufs_ns = modGLB.ufs.ns
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.ns = Value
        End Set
    End Property

    Public Property ufs_def() As Single
        Get
            ufs_def = modGLB.ufs.def
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.def = Value
        End Set
    End Property

    Public Property ufs_Fire() As Single
        Get
            ufs_Fire = modGLB.ufs.Fire
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.Fire = Value
        End Set
    End Property

    Public Property ufs_MAX() As Single
        Get
            ufs_MAX = modGLB.ufs.MAX
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.MAX = Value
        End Set
    End Property

    Public Property ufs_aa() As Single
        Get
            ufs_aa = modGLB.ufs.aa
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.aa = Value
        End Set
    End Property

    Public Property ufs_aaP() As Single
        Get
            ufs_aaP = modGLB.ufs.aaP
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.aaP = Value
        End Set
    End Property

    Public Property ufs_aaN() As Single
        Get
            ufs_aaN = modGLB.ufs.aaN
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.aaN = Value
        End Set
    End Property


    Public Property ufs_bb() As Single
        Get
            ufs_bb = modGLB.ufs.bb
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.bb = Value
        End Set
    End Property


    Public Property ufs_cc() As Single
        Get
            ufs_cc = modGLB.ufs.cc
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.cc = Value
        End Set
    End Property


    Public Property ufs_dd() As Single
        Get
            ufs_dd = modGLB.ufs.dd
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.dd = Value
        End Set
    End Property

    Public Property ufs_dd1() As Single
        Get
            ufs_dd1 = modGLB.ufs.dd1
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.dd1 = Value
        End Set
    End Property

    Public Property ufs_dd2() As Single
        Get
            ufs_dd2 = modGLB.ufs.dd2
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.dd2 = Value
        End Set
    End Property

    Public Property ufs_ee() As Single
        Get
            ufs_ee = modGLB.ufs.ee
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.ee = Value
        End Set
    End Property

    Public Property ufs_ee1() As Single
        Get
            ufs_ee1 = modGLB.ufs.ee1
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.ee1 = Value
        End Set
    End Property

    Public Property ufs_ee2() As Single
        Get
            ufs_ee2 = modGLB.ufs.ee2
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.ee2 = Value
        End Set
    End Property

    Public Property ufs_ff() As Single
        Get
            ufs_ff = modGLB.ufs.ff
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.ff = Value
        End Set
    End Property

    Public Property ufs_gg() As Single
        Get
            ufs_gg = modGLB.ufs.gg
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.gg = Value
        End Set
    End Property

    Public Property ufs_hh() As Single
        Get
            ufs_hh = modGLB.ufs.hh
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.hh = Value
        End Set
    End Property
    Public Property ufs_ii() As Single
        Get
            ufs_ii = modGLB.ufs.ii
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.ii = Value
        End Set
    End Property
    Public Property ufs_i2() As Single
        Get
            ufs_i2 = modGLB.ufs.i2
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.i2 = Value
        End Set
    End Property
    Public Property ufs_i21() As Single
        Get
            ufs_i21 = modGLB.ufs.i21
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.i21 = Value
        End Set
    End Property
    Public Property ufs_i22() As Single
        Get
            ufs_i22 = modGLB.ufs.i22
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.i22 = Value
        End Set
    End Property
    Public Property ufs_jj() As Single
        Get
            ufs_jj = modGLB.ufs.jj
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.jj = Value
        End Set
    End Property
    Public Property ufs_kk() As Single
        Get
            ufs_kk = modGLB.ufs.kk
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.kk = Value
        End Set
    End Property
    Public Property ufs_ll() As Single
        Get
            ufs_ll = modGLB.ufs.ll
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.ll = Value
        End Set
    End Property
    Public Property ufs_mm() As Single
        Get
            ufs_mm = modGLB.ufs.mm
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.mm = Value
        End Set
    End Property
    Public Property ufs_nn() As Single
        Get
            ufs_nn = modGLB.ufs.nn
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.nn = Value
        End Set
    End Property
    Public Property ufs_oo() As Single
        Get
            ufs_oo = modGLB.ufs.oo
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.oo = Value
        End Set
    End Property

    Public Property ufs_pp() As Single
        Get
            ufs_pp = modGLB.ufs.pp
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.ufs.pp = Value
        End Set
    End Property

#End Region

#Region "NS Methods/Properties"

    Public Property ns_udlT() As Single
        Get
            ' Normal-stage results in modGLB.NS. CalcGraphics also reads NS.Va, NS.def, NS.defA
            ' and NS.defpr for its curves.
            ns_udlT = modGLB.NS.udlT
        End Get

        Friend Set(ByVal Value As Single)
            modGLB.NS.udlT = Value
        End Set
    End Property

    Public Property ns_MrP() As Single
        Get
            ns_MrP = modGLB.NS.MrP
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.MrP = Value
        End Set
    End Property

    Public Property ns_Vr() As Single
        Get
            ns_Vr = modGLB.NS.Vr
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.Vr = Value
        End Set
    End Property

    Public Property ns_VS() As Single
        Get
            ns_VS = modGLB.NS.VS
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.VS = Value
        End Set
    End Property

    Public Property ns_def() As Single
        Get
            ns_def = modGLB.NS.def
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.def = Value
        End Set
    End Property

    Public Property ns_defA() As Single
        Get
            ns_defA = modGLB.NS.defA
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.defA = Value
        End Set
    End Property

    Public Property ns_defD() As Single
        Get
            ns_defD = modGLB.NS.defD
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.defD = Value
        End Set
    End Property

    Public Property ns_V_deck() As Single
        Get
            ns_V_deck = modGLB.NS.V_deck
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.V_deck = Value
        End Set
    End Property

    Public Property ns_V_bar() As Single
        Get
            ns_V_bar = modGLB.NS.V_bar
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.V_bar = Value
        End Set
    End Property

    Public Property ns_M_bar() As Single
        Get
            ns_M_bar = modGLB.NS.M_bar
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.M_bar = Value
        End Set
    End Property

    Public Property ns_V_stud() As Single
        Get
            ns_V_stud = modGLB.NS.V_stud
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.V_stud = Value
        End Set
    End Property

    Public Property ns_vc() As Single
        Get
            ns_vc = modGLB.NS.vc
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.vc = Value
        End Set
    End Property
    Public Property ns_v() As Single
        Get
            ns_v = modGLB.NS.v
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.v = Value
        End Set
    End Property
    Public Property ns_VRc() As Single
        Get
            ns_VRc = modGLB.NS.VRc
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.VRc = Value
        End Set
    End Property
    Public Property ns_VRp() As Single
        Get
            ns_VRp = modGLB.NS.VRp
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.VRp = Value
        End Set
    End Property
    Public Property ns_tauRD() As Single
        Get
            ns_tauRD = modGLB.NS.tauRD
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.tauRD = Value
        End Set
    End Property
    Public Property ns_kv() As Single
        Get
            ns_kv = modGLB.NS.kv
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.kv = Value
        End Set
    End Property
    Public Property ns_eta() As Single
        Get
            ns_eta = modGLB.NS.eta
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.eta = Value
        End Set
    End Property
    Public Property ns_defP() As Single
        Get
            ns_defP = modGLB.NS.defP
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.defP = Value
        End Set
    End Property
    Public Property ns_defpr() As Single
        Get
            ns_defpr = modGLB.NS.defpr
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.defpr = Value
        End Set
    End Property
    Public Property ns_Vpr() As Single
        Get
            ns_Vpr = modGLB.NS.Vpr
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.Vpr = Value
        End Set
    End Property
    Public Property ns_Man() As Single
        Get
            ns_Man = modGLB.NS.Man
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.Man = Value
        End Set
    End Property
    Public Property ns_Map() As Single
        Get
            ns_Map = modGLB.NS.Map
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.Map = Value
        End Set
    End Property
    Public Property ns_Va() As Single
        Get
            ns_Va = modGLB.NS.Va
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.Va = Value
        End Set
    End Property
    Public Property ns_Vas() As Single
        Get
            ns_Vas = modGLB.NS.Vas
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.Vas = Value
        End Set
    End Property
    Public Property ns_Av() As Single
        Get
            ns_Av = modGLB.NS.Av
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.Av = Value
        End Set
    End Property

    Public Property ns_Lv() As Single
        Get
            ns_Lv = modGLB.NS.Lv
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.Lv = Value
        End Set
    End Property
    Public Property ns_MposMax() As Single
        Get
            ns_MposMax = modGLB.NS.MposMax
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.MposMax = Value
        End Set
    End Property

    Public Property ns_DiposMax() As Single
        Get
            ns_DiposMax = modGLB.NS.DiposMax
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.DiposMax = Value
        End Set
    End Property

    Public Property ns_DAposMax() As Single
        Get
            ns_DAposMax = modGLB.NS.DAposMax
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.DAposMax = Value
        End Set
    End Property

    Public Property ns_DDposMax() As Single
        Get
            ns_DDposMax = modGLB.NS.DDposMax
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.DDposMax = Value
        End Set
    End Property

    <ComVisible(True)>
    Public ReadOnly Property NS_P_pbRd() As Single
        Get
            ' Eurocode longitudinal-shear result from rslt_intermediate; not reset by this class.
            NS_P_pbRd = rslt_intermediate.EC_NS_slab_Longitudinal_shear.P_pbRd
        End Get

    End Property

    Public Property cs_udlT() As Single
        Get
            ' Construction-stage results in modGLB.CS; Va1 and Va3 are built from CS.Va and
            ' CS.VaW.
            cs_udlT = modGLB.CS.udlT
        End Get

        Friend Set(ByVal Value As Single)
            modGLB.CS.udlT = Value
        End Set
    End Property

    Public Property cs_MrN() As Single
        Get
            cs_MrN = modGLB.CS.MrN
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.MrN = Value
        End Set
    End Property
    Public Property cs_MrP() As Single
        Get
            cs_MrP = modGLB.CS.MrP
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.MrP = Value
        End Set
    End Property
    Public Property cs_Vr() As Single
        Get
            cs_Vr = modGLB.CS.Vr
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.Vr = Value
        End Set
    End Property
    Public Property cs_Vrv() As Single
        Get
            cs_Vrv = modGLB.CS.Vrv
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.Vrv = Value
        End Set
    End Property
    Public Property cs_Vrb() As Single
        Get
            cs_Vrb = modGLB.CS.Vrb
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.Vrb = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property cs_VS() As Single
        Get
            ' Unlike the cs_* results around it, cs_VS is a buffered input; SetGlobalsFromProps
            ' copies it to CS.VS.
            cs_VS = lCS_VS
        End Get
        Set(ByVal Value As Single)
            lCS_VS = Value
        End Set
    End Property

    Public Property cs_Pw() As Single
        Get
            cs_Pw = modGLB.CS.Pw
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.Pw = Value
        End Set
    End Property

    Public Property cs_pdist() As Short
        Get
            cs_pdist = modGLB.CS.pdist
        End Get
        Friend Set(ByVal Value As Short)
            modGLB.CS.pdist = Value
        End Set
    End Property
    Public Property cs_def() As Single
        Get
            cs_def = modGLB.CS.def
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.def = Value
        End Set
    End Property
    Public Property cs_def1() As Single
        Get
            cs_def1 = modGLB.CS.def1
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.def1 = Value
        End Set
    End Property


    <ComVisible(True)>
    Public ReadOnly Property lLoad_dlcSuperPonding() As Single
        Get
            lLoad_dlcSuperPonding = modGLB.lLoad.dlc_SuperPonding

        End Get

    End Property

    Public Property cs_defP() As Single
        Get
            cs_defP = modGLB.CS.defP
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.defP = Value
        End Set
    End Property

    Public Property cs_Vpr() As Single
        Get
            cs_Vpr = modGLB.CS.Vpr
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.Vpr = Value
        End Set
    End Property

    Public Property cs_pv() As Single
        Get
            ' Backed by CS.pv_Renamed.
            cs_pv = modGLB.CS.pv_Renamed
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.pv_Renamed = Value
        End Set
    End Property

    Public Property cs_pb() As Single
        Get
            cs_pb = modGLB.CS.pb
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.pb = Value
        End Set
    End Property

    Public Property cs_Man() As Single
        Get
            cs_Man = modGLB.CS.Man
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.Man = Value
        End Set
    End Property

    Public Property cs_Map() As Single
        Get
            cs_Map = modGLB.CS.Map
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.Map = Value
        End Set
    End Property
    Public Property cs_MaPn() As Single
        Get
            cs_MaPn = modGLB.CS.MaPn
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.MaPn = Value
        End Set
    End Property
    Public Property cs_Va() As Single
        Get
            cs_Va = modGLB.CS.Va
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.Va = Value
        End Set
    End Property
    Public Property cs_RLM() As Single
        Get
            cs_RLM = modGLB.CS.RLM
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.RLM = Value
        End Set
    End Property
    Public Property cs_RLP() As Single
        Get
            cs_RLP = modGLB.CS.RLP
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.RLP = Value
        End Set
    End Property
    Public Property cs_VaM() As Single
        Get
            cs_VaM = modGLB.CS.VaM
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.VaM = Value
        End Set
    End Property
    Public Property cs_xmP() As Single
        Get
            cs_xmP = modGLB.CS.xmP
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.xmP = Value
        End Set
    End Property
    Public Property cs_RcUP() As Single
        Get
            cs_RcUP = modGLB.CS.RcUP
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.RcUP = Value
        End Set
    End Property
    Public Property cs_ManW() As Single
        Get
            cs_ManW = modGLB.CS.ManW
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.ManW = Value
        End Set
    End Property
    Public Property cs_VaW() As Single
        Get
            cs_VaW = modGLB.CS.VaW
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.VaW = Value
        End Set
    End Property
    Public Property CS_VaMW() As Single
        Get
            CS_VaMW = modGLB.CS.VaMW
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.VaMW = Value
        End Set
    End Property

    Public Property cs_VaWMaxReac() As Single
        Get
            cs_VaWMaxReac = modGLB.CS.VaWMaxReac
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.VaWMaxReac = Value
        End Set
    End Property

    Public Property cs_ManWMaxReac() As Single
        Get
            cs_ManWMaxReac = modGLB.CS.ManWMaxReac
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.ManWMaxReac = Value
        End Set
    End Property

    Public Property cs_VaMWMaxReac() As Single
        Get
            cs_VaMWMaxReac = modGLB.CS.VaMWMaxReac
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.VaMWMaxReac = Value
        End Set
    End Property
    Public Property cs_VaMMaxOverallShear() As Single
        Get
            cs_VaMMaxOverallShear = modGLB.CS.VaMMaxOverallShear
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.VaMMaxOverallShear = Value
        End Set
    End Property

    Public Property cs_VAMWMaxIntermShear() As Single
        Get
            cs_VAMWMaxIntermShear = modGLB.CS.VAMWMaxIntermShear
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.VAMWMaxIntermShear = Value
        End Set
    End Property
    Public Property cs_ManWMaxIntermShear() As Single
        Get
            cs_ManWMaxIntermShear = modGLB.CS.ManWMaxIntermShear
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.ManWMaxIntermShear = Value
        End Set
    End Property

    Public Property cs_ManSLS() As Single
        Get
            cs_ManSLS = modGLB.CS.ManSLS
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.ManSLS = Value
        End Set
    End Property

    Public Property cs_VaSLSMaxHog() As Single
        Get
            cs_VaSLSMaxHog = modGLB.CS.VaSLSMaxHog
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.VaSLSMaxHog = Value
        End Set
    End Property

    Public Property cs_VaSLS() As Single
        Get
            cs_VaSLS = modGLB.CS.VaSLS
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.VaSLS = Value
        End Set
    End Property

    Public Property cs_ManSLSMaxReact() As Single
        Get
            cs_ManSLSMaxReact = modGLB.CS.ManSLSMaxReact
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.CS.ManSLSMaxReact = Value
        End Set
    End Property

    Public Property mesh_limitCover() As Single
        Get
            mesh_limitCover = modGLB.Mesh.limitCover
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.Mesh.limitCover = Value
        End Set
    End Property

    Public Property mesh_CalculatedMesh() As String
        Get
            mesh_CalculatedMesh = modGLB.Mesh.CalculatedMesh
        End Get
        Friend Set(ByVal Value As String)
            modGLB.Mesh.CalculatedMesh = Value
        End Set
    End Property

    Public Property bar_CalculatedBar() As String
        Get
            bar_CalculatedBar = modGLB.Bar.CalculatedBar
        End Get
        Friend Set(ByVal Value As String)
            modGLB.Bar.CalculatedBar = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property Run_ModifyMRCurve() As Boolean
        Get
            ' Copied to Call_Modify_MRCurve by SetGlobalsFromProps.
            Run_ModifyMRCurve = lRun_ModifyMRCurve
        End Get
        Set(ByVal Value As Boolean)
            lRun_ModifyMRCurve = Value
        End Set
    End Property

#End Region

    <ComVisible(True)>
    Public Property Vdove() As Single
        Get
            Vdove = lVdove
        End Get
        Set(ByVal Value As Single)
            ' lvdove is the lVdove field; VB names ignore case.
            lvdove = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property iem_flag() As Boolean
        Get
            iem_flag = liem_flag
        End Get
        Set(ByVal Value As Boolean)
            liem_flag = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property Ixh() As Single
        Get
            ' Stored in ldeck_Ixh and copied to Deck.Ixh, although the property name lacks the
            ' deck_ prefix.
            Ixh = ldeck_Ixh
        End Get
        Set(ByVal Value As Single)
            ldeck_Ixh = Value
        End Set
    End Property


    <ComVisible(True)>
    Public Property WCC() As Single
        Get
            ' Stored in ldeck_WCC and copied to Deck.WCC.
            WCC = ldeck_WCC
        End Get
        Set(ByVal Value As Single)
            ldeck_WCC = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property curProject_iCode() As Integer
        Get
            ' CalcGraphics compares this buffered value with design_code.EC3_EC4 before any copy
            ' has been made.
            curProject_iCode = lcurProject_icode
        End Get
        Set(ByVal Value As Integer)
            lcurProject_icode = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property iLocale() As Integer
        Get
            iLocale = lLocale
        End Get
        Set(ByVal Value As Integer)
            lLocale = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property out_Max_Stat() As Single
        Get
            ' Returns the shared Max_Stat, which out_Fire_Adj_mom also uses as its index into
            ' Fire.Adj_mom.
            out_Max_Stat = Max_Stat
        End Get
        Set(ByVal Value As Single)
            lout_Max_Stat = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property out_Fire_Span1() As Single
        Get
            ' Returns Fire.Span1 from the shared fire results.
            out_Fire_Span1 = Fire.Span1
        End Get
        Set(ByVal Value As Single)
            lout_Fire_Span1 = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property out_Fire_Span2() As Single
        Get
            out_Fire_Span2 = Fire.Span2
        End Get
        Set(ByVal Value As Single)
            lout_Fire_Span2 = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property out_Fire_Force() As Single
        Get
            ' The fibre fire result at the governing segment; 0 before a fibre analysis.
            If Not Fire.Force Is Nothing Then out_Fire_Force = Fire.Force(Bond_Stat)
        End Get
        Set(ByVal Value As Single)
            lout_Fire_Force = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property out_Fire_FBond() As Single
        Get
            ' The fibre fire result at the governing segment; 0 before a fibre analysis.
            If Not Fire.FBond Is Nothing Then out_Fire_FBond = Fire.FBond(Bond_Stat)
        End Get
        Set(ByVal Value As Single)
            lout_Fire_FBond = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property out_Fire_UF_bond() As Single
        Get
            out_Fire_UF_bond = Fire.UF_bond
        End Get
        Set(ByVal Value As Single)
            lout_Fire_UF_bond = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property out_Fire_Adj_mom() As Single
        Get
            ' The fibre fire result at the governing segment; 0 before a fibre analysis.
            If Not Fire.Adj_mom Is Nothing Then out_Fire_Adj_mom = Fire.Adj_mom(Max_Stat)
        End Get
        Set(ByVal Value As Single)
            lout_Fire_Adj_mom = Value
        End Set
    End Property

    <ComVisible(True)>
    Public ReadOnly Property out_Fire_total_UDL() As Single
        Get
            out_Fire_total_UDL = Fire.total_UDL
        End Get

    End Property


    <ComVisible(True)>
    Public Property out_Slabdata_Frequency() As Single
        Get
            out_Slabdata_Frequency = Slab.Frequency
        End Get
        Set(ByVal Value As Single)
            lout_Slabdata_Frequency = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property out_Bond_Stat() As Single
        Get
            ' Bond_Stat is also the index that out_Fire_Force and out_Fire_FBond use; reset sets
            ' it to 0.
            out_Bond_Stat = Bond_Stat
        End Get
        Set(ByVal Value As Single)
            lout_Bond_Stat = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property out_sigma_sag_sls() As Single
        Get
            out_sigma_sag_sls = CS.sigma_sag_sls
        End Get
        Set(ByVal Value As Single)
            lout_sigma_sag_sls = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property out_sigma_hog_sls() As Single
        Get
            out_sigma_hog_sls = CS.sigma_hog_sls
        End Get
        Set(ByVal Value As Single)
            lout_sigma_hog_sls = Value
        End Set
    End Property

    <ComVisible(True)>
    Public Property out_str() As String
        Get
            ' Both accessors use the shared strix, so a value set here reads back and is seen by
            ' every instance.
            out_str = strix
        End Get
        Set(ByVal Value As String)
            strix = Value
        End Set
    End Property


    <ComVisible(True)>
    Public Function ns_xi(ByVal index As Integer) As Single
        ' An index outside NS.xi raises and is caught at L0. Error_Code then takes the runtime
        ' error number and the result stays 0.
        On Error GoTo L0
        ClearErrorProps()
        Return NS.xi(index)

' L0 is reached only through the error handler, because the normal path returns before it.
L0:     Error_Code = Err.Number
        Error_Message = Err.Description
        Error_Source = "Function ns_xi"

    End Function

    <ComVisible(True)>
    Public Function ns_vi(ByVal index As Integer) As Single
        On Error GoTo L0
        ' ns_vi and the three functions below do not clear the error first, so a successful call
        ' leaves any earlier error in place; a failed one returns 0 with the runtime error
        ' recorded.
        Return NS.Vi(index)

L0:     Error_Code = Err.Number
        Error_Message = Err.Description
        Error_Source = "Function ns_vi"
    End Function

    <ComVisible(True)>
    Public Function ns_defii(ByVal index As Integer) As Single
        On Error GoTo L0
        Return NS.defii(index)

L0:     Error_Code = Err.Number
        Error_Message = Err.Description
        Error_Source = "Function ns_defii"
    End Function

    <ComVisible(True)>
    Public Function ns_defAi(ByVal index As Integer) As Single
        On Error GoTo L0
        Return NS.defAi(index)

L0:     Error_Code = Err.Number
        Error_Message = Err.Description
        Error_Source = "Function ns_defAi"
    End Function

    <ComVisible(True)>
    Public Function ns_defDi(ByVal index As Integer) As Single
        On Error GoTo L0
        Return NS.defDi(index)

L0:     Error_Code = Err.Number
        Error_Message = Err.Description
        Error_Source = "Function ns_defDi"
    End Function

    <ComVisible(True)>
    Public Property deck_LongShearMeth() As Integer
        Get
            ' The backing field is a Single. The Integer converts implicitly because Option Strict
            ' is Off.
            deck_LongShearMeth = ldeck_longShearMeth
        End Get
        Set(ByVal Value As Integer)
            ' The Integer widens to Single without loss.
            ldeck_longShearMeth = Value
        End Set
    End Property

    ''' <summary>
    ''' Adds a load parallel to the span as two rows of the ALL table. The dead row is typed "S" and
    ''' the live row "L", and both carry the same b0, tf and start/end positions.
    ''' </summary>
    <ComVisible(True)>
    Public Function addParallelLoad(ByVal dead As Single, ByVal live As Single, ByVal b0 As Single, ByVal tf As Single, ByVal loadStart As Single, ByVal loadEnd As Single) As Boolean

        On Error GoTo L0
        ClearErrorProps()
        ' Rows go to the slot index_all names. Nothing here resizes lLoad.ALLt or lLoad.all, so a
        ' slot past their bounds raises and L0 records it.
        lLoad.ALLt(index_all) = "S"
        ' Column layout: 1 load value, 2 b0, 3 tf, 4 start, 5 end. Example: a first call with dead
        ' 2 and live 3 fills rows 1 and 2 and leaves index_all at 3.
        lLoad.all(index_all, 1) = dead
        lLoad.all(index_all, 2) = b0
        lLoad.all(index_all, 3) = tf
        lLoad.all(index_all, 4) = loadStart
        lLoad.all(index_all, 5) = loadEnd
        index_all = index_all + 1
        ' If writing the live row raises, index_all has already moved past the dead row. A False
        ' return can therefore still leave one row that the next analyse counts.
        lLoad.ALLt(index_all) = "L"
        lLoad.all(index_all, 1) = live
        lLoad.all(index_all, 2) = b0
        lLoad.all(index_all, 3) = tf
        lLoad.all(index_all, 4) = loadStart
        lLoad.all(index_all, 5) = loadEnd
        ' A successful call adds exactly two rows, dead then live.
        index_all = index_all + 1

        Return True

L0:     Error_Code = Err.Number
        Error_Message = Err.Description
        Error_Source = "Method: addParallelLoad"
        Return False
    End Function


    ''' <summary>
    ''' Perpendicular loads go to the separate ALR table as an "S" row and an "L" row at position x.
    ''' </summary>
    <ComVisible(True)>
    Public Function addPerpendicularLoad(ByVal dead As Single, ByVal live As Single, ByVal b0 As Single, ByVal tf As Single, ByVal x As Single) As Boolean
        On Error GoTo L0
        ClearErrorProps()
        ' ALR rows use four columns: load value, b0, tf and x.
        lLoad.ALRt(index_alr) = "S"
        lLoad.ALR(index_alr, 1) = dead
        lLoad.ALR(index_alr, 2) = b0
        lLoad.ALR(index_alr, 3) = tf
        lLoad.ALR(index_alr, 4) = x
        index_alr = index_alr + 1
        lLoad.ALRt(index_alr) = "L"
        lLoad.ALR(index_alr, 1) = live
        lLoad.ALR(index_alr, 2) = b0
        lLoad.ALR(index_alr, 3) = tf
        lLoad.ALR(index_alr, 4) = x
        ' Example: after two calls index_alr is 5, and the next analyse sets NUMALR to 4.
        index_alr = index_alr + 1

        Return True
L0:     Error_Code = Err.Number
        Error_Message = Err.Description
        Error_Source = "Method: addPerpendicularLoad"
        Return False
    End Function
    ''' <summary>
    ''' Copies the perpendicular-load table into the caller's arrays, slots 1 to NUMALR; slot 0 is
    ''' never written. NUMALR changes only in analyse and reset, so rows added since the last
    ''' analyse are not returned. With NUMALR 0 the arrays come back unchanged and the result is
    ''' still True.
    ''' </summary>
    <ComVisible(True)>
    Public Function getPerpendicularLoad(ByRef load_value() As Single, ByRef load_type() As String, ByRef b0() As Single, ByRef tf() As Single, ByRef x() As Single) As Boolean
        Dim j As Integer

        ' NUMALR is a Single and converts to the loop bound. No rows are read past NUMALR, even if
        ' later add calls wrote more.
        For j = 1 To NUMALR
            ' ReDim Preserve on every pass grows each array by one and keeps the rows already
            ' copied.
            ReDim Preserve load_value(j)
            ReDim Preserve b0(j)
            ReDim Preserve tf(j)
            ReDim Preserve x(j)
            ReDim Preserve load_type(j)

            ' load_value carries both dead and live values; load_type tells them apart with "S" or
            ' "L".
            load_value(j) = lLoad.ALR(j, 1)
            b0(j) = lLoad.ALR(j, 2)
            tf(j) = lLoad.ALR(j, 3)
            x(j) = lLoad.ALR(j, 4)
            load_type(j) = lLoad.ALRt(j)
        Next j

        Return True
    End Function
    ''' <summary>
    ''' Same rules as getPerpendicularLoad, over the ALL table and NUMALL. Point loads appear here
    ''' too, since they are stored as parallel rows.
    ''' </summary>
    <ComVisible(True)>
    Public Function getParallelLoad(ByRef load_value() As Single, ByRef load_type() As String, ByRef b0() As Single, ByRef tf() As Single, ByRef load_start() As Single, ByRef load_end() As Single) As Boolean
        Dim j As Integer

        ' Same loop over the ALL table, bounded by NUMALL.
        For j = 1 To NUMALL
            ReDim Preserve load_value(j)
            ReDim Preserve b0(j)
            ReDim Preserve tf(j)
            ReDim Preserve load_start(j)
            ReDim Preserve load_end(j)
            ReDim Preserve load_type(j)

            load_value(j) = lLoad.all(j, 1)
            b0(j) = lLoad.all(j, 2)
            tf(j) = lLoad.all(j, 3)
            load_start(j) = lLoad.all(j, 4)
            load_end(j) = lLoad.all(j, 5)
            load_type(j) = lLoad.ALLt(j)
        Next j

        Return True
    End Function

    ''' <summary>
    ''' A point load is stored as a parallel line load spread over length and centred on location.
    ''' It counts in NUMALL and is returned by getParallelLoad.
    ''' </summary>
    <ComVisible(True)>
    Public Function addPointLoad(ByVal dead As Single, ByVal live As Single, ByVal b0 As Single, ByVal tf As Single, ByVal location As Single, ByVal length As Single) As Boolean

        On Error GoTo L0
        ClearErrorProps()
        lLoad.ALLt(index_all) = "S"
        Dim xi As Single
        Dim xf As Single
        Dim dist As Single

        ' xi and xf are the two ends of the spread, and dist is their gap, equal to the absolute
        ' length.
        xi = location - length / 2
        xf = location + length / 2
        dist = Math.Abs(xf - xi)

        ' A zero length would divide by zero, so the load is set to 0 instead. The rows are still
        ' added but carry no load.
        If dist = 0 Then
            dead = 0
        Else
            ' The total becomes an intensity per 1000 length units. Example: dead 10 at location
            ' 1500 with length 200 gives 10 / 0.2 = 50, applied from 1400 to 1600.
            dead = dead / ((dist) / 1000)
        End If


        ' dead now holds an intensity, not the total passed in.
        lLoad.all(index_all, 1) = dead
        lLoad.all(index_all, 2) = b0
        lLoad.all(index_all, 3) = tf
        ' For a negative length the start lies after the end, while the intensity stays positive
        ' because dist uses the absolute value.
        lLoad.all(index_all, 4) = location - length / 2
        lLoad.all(index_all, 5) = location + length / 2
        index_all = index_all + 1
        ' The live row reuses dist, so both rows share the same spread and positions.
        lLoad.ALLt(index_all) = "L"

        If dist = 0 Then
            live = 0
        Else
            ' Example: live 4 over length 200 gives 4 / 0.2 = 20.
            live = live / ((dist) / 1000)
        End If

        lLoad.all(index_all, 1) = live
        lLoad.all(index_all, 2) = b0
        lLoad.all(index_all, 3) = tf
        lLoad.all(index_all, 4) = location - length / 2
        lLoad.all(index_all, 5) = location + length / 2
        index_all = index_all + 1

        Return True
L0:     Error_Code = Err.Number
        Error_Message = Err.Description
        Error_Source = "Method: addPointLoad"

        Return False
    End Function

    ''' <summary>
    ''' Appends one row of ten values. lFireDataArray keeps every row flat and 1-based.
    ''' FireDataArray is rebuilt in full on each call as a counter × 10 table, with each value
    ''' multiplied by 10.
    ''' </summary>
    <ComVisible(True)>
    Public Function addFireData(ByVal Item1 As Single, ByVal Item2 As Single, ByVal Item3 As Single, ByVal Item4 As Single, ByVal Item5 As Single, ByVal Item6 As Single, ByVal Item7 As Single, ByVal Item8 As Single, ByVal Item9 As Single, ByVal Item10 As Single) As Boolean

        Dim kkk As Long

        On Error GoTo L0
        ClearErrorProps()
        ' The counter rises first because both the new array size and the write position are
        ' derived from it.
        modGLB.lFireDataArrayCounter = modGLB.lFireDataArrayCounter + 1

        ' Size counter × 10 gives slots 0 to counter × 10; slot 0 is never written.
        ReDim Preserve modGLB.lFireDataArray(modGLB.lFireDataArrayCounter * 10)
        ' Row n occupies flat slots (n - 1) × 10 + 1 to n × 10. Example: the second call writes
        ' slots 11 to 20.
        kkk = (modGLB.lFireDataArrayCounter - 1) * 10 + 1

        modGLB.lFireDataArray(kkk) = Item1
        modGLB.lFireDataArray(kkk + 1) = Item2
        modGLB.lFireDataArray(kkk + 2) = Item3
        modGLB.lFireDataArray(kkk + 3) = Item4
        modGLB.lFireDataArray(kkk + 4) = Item5
        modGLB.lFireDataArray(kkk + 5) = Item6
        modGLB.lFireDataArray(kkk + 6) = Item7
        modGLB.lFireDataArray(kkk + 7) = Item8
        modGLB.lFireDataArray(kkk + 8) = Item9
        modGLB.lFireDataArray(kkk + 9) = Item10


        ' ReDim without Preserve discards the old table, so every stored row is copied again. Row
        ' 0 and column 0 stay unused.
        ReDim modGLB.FireDataArray(modGLB.lFireDataArrayCounter, 10)
        Dim i As Long, j As Long
        Dim kk As Long = 1
        For i = 1 To modGLB.lFireDataArrayCounter
            For j = 1 To 10
                ' Example: Item1 2.5 in the first row gives FireDataArray(1, 1) = 25, while
                ' lFireDataArray(1) keeps 2.5.
                modGLB.FireDataArray(i, j) = modGLB.lFireDataArray(kk) * 10.0#
                kk += 1
            Next
        Next

        Return True
L0:     Error_Code = Err.Number
        Error_Message = Err.Description
        Error_Source = "Method: addFireData"
        Return False

    End Function

    ''' <summary>
    ''' Appends one point to five parallel 1-based arrays, which always share the length
    ''' FireDataCount.
    ''' </summary>
    <ComVisible(True)>
    Public Function addFireFibreData(ByVal Phi As Single, ByVal MomRes As Single, ByVal Eav As Single, ByVal DeckForce As Single, ByVal DMom As Single) As Boolean

        On Error GoTo L0
        ClearErrorProps()
        ' The count rises first; each array then grows to slot FireDataCount, keeping slot 0
        ' unused.
        modGLB.FireDataCount += 1
        ReDim Preserve modGLB.Phi(modGLB.FireDataCount)
        ReDim Preserve modGLB.Mom_Res(modGLB.FireDataCount)
        ReDim Preserve modGLB.eav(modGLB.FireDataCount)
        ReDim Preserve modGLB.DeckForce(modGLB.FireDataCount)
        ReDim Preserve modGLB.DMom(modGLB.FireDataCount)

        modGLB.Phi(modGLB.FireDataCount) = Phi
        modGLB.Mom_Res(modGLB.FireDataCount) = MomRes
        modGLB.eav(modGLB.FireDataCount) = Eav
        modGLB.DeckForce(modGLB.FireDataCount) = DeckForce
        modGLB.DMom(modGLB.FireDataCount) = DMom

        ' DataPts is one less than the number of points: after five calls it is 4.
        modGLB.DataPts = modGLB.FireDataCount - 1

        Return True
L0:     Error_Code = Err.Number
        Error_Message = Err.Description
        Error_Source = "Method: addFireFibreData"
        Return False
    End Function

    ''' <summary>
    ''' Sets the arrays to Nothing and the counter to 0. The next addFireData grows them again from
    ''' slot 1.
    ''' </summary>
    Private Sub ClearFireData()
        ' Setting the arrays to Nothing lets the next ReDim Preserve start from a new array.
        modGLB.lFireDataArray = Nothing
        modGLB.FireDataArray = Nothing
        modglb.lFireDataArrayCounter = 0

    End Sub

    Private Sub ClearFireFibreData()
        ' The five fibre arrays are cleared together so they keep one shared length.
        modGLB.Phi = Nothing
        modGLB.Mom_Res = Nothing
        modGLB.eav = Nothing
        modGLB.DeckForce = Nothing
        modGLB.DMom = Nothing
        modglb.FireDataCount = 0
        modGLB.DataPts = 0
    End Sub


    <ComVisible(True)>
    Public Function analyse() As Boolean
        ' Inputs are copied into the shared globals only on the first analyse, printCS or printNS
        ' after reset. Property values set after that copy are not seen by the analysis until
        ' reset clears this flag.
        If Not GlobalVariablesWereSetFromInputPropertiesFlag Then
            SetGlobalsFromProps()
            GlobalVariablesWereSetFromInputPropertiesFlag = True
        End If
        ' Errors are cleared after the copy, so each run starts with Error_Code 0.
        ClearErrorProps()

        ' iLocale selects the locale and national annex; only 4 and 5 select an annex other than
        ' UK_NAD. Values outside 0 to 5 leave the previous curProject.iLocale and iNAD in place.
        Select Case iLocale
            Case 0
                curProject.iLocale = modGLB.en_locale.L06_other
                curProject.iNAD = pelnoRo.lorvaraEurocodeTypes.common.types.en_EC_NADs.NAD_UK
            Case 1
                curProject.iLocale = modGLB.en_locale.L01_UK
                curProject.iNAD = pelnoRo.lorvaraEurocodeTypes.common.types.en_EC_NADs.NAD_UK
            Case 2
                curProject.iLocale = modGLB.en_locale.L02_NewZealand
                curProject.iNAD = pelnoRo.lorvaraEurocodeTypes.common.types.en_EC_NADs.NAD_UK
            Case 3
                curProject.iLocale = modGLB.en_locale.L03_rest_of_the_world
                curProject.iNAD = pelnoRo.lorvaraEurocodeTypes.common.types.en_EC_NADs.NAD_UK
            Case 4
                curProject.iLocale = modGLB.en_locale.L04_Ireland
                curProject.iNAD = pelnoRo.lorvaraEurocodeTypes.common.types.en_EC_NADs.NAD_Ireland
            Case 5
                curProject.iLocale = modGLB.en_locale.L05_Netherlands
                curProject.iNAD = pelnoRo.lorvaraEurocodeTypes.common.types.en_EC_NADs.NAD_Holland

        End Select



        ' Uses the copied globals, so a later change to fire_prd or fire_prdmax has no effect
        ' until reset. With reset defaults (prd 60, prdmax 0) Fibre.Flag is False.
        If modglb.Fire.prd > modGLB.Fire.prdMax Then
            modGLB.Fibre.Flag = False
        Else
            modGLB.Fibre.Flag = True
        End If

        ' Each counter points one past the last row written, so the row count is counter - 1.
        ' Example: one addParallelLoad call leaves index_all at 3 and NUMALL at 2.
        modGLB.NUMALR = index_alr - 1
        modGLB.NUMALL = index_all - 1

        ' These run after the globals were copied. They change the buffered bar_dia and mesh_type
        ' and the selection flags, while Bar.dia and Mesh.type keep the copied values.
        calculateBarDia()
        calculateMesh()

        ' Single span clears span2 and multiple spans copy span1 into it. As above, this changes
        ' only the buffered property, not SPAN2.
        If spanType = 1 Then
            span2 = 0
        ElseIf spanType = 2 Then
        ElseIf spanType = 3 Then
            span2 = span1
        End If


        Dim exitFlag As Boolean

        ' modANAL.Analyse signals failure through exitFlag, so the return value is its inverse.
        modANAL.Analyse(exitFlag, "ALL")
        If exitFlag Then
            analyse = False
        Else
            analyse = True
        End If

        If Not exitFlag Then
            AnalyseCalledFlag = True
        Else
            ' After a failure every "called" flag is cleared. The graphics index properties then
            ' report errors until a run succeeds again.
            AnalyseCalledFlag = False
            PrintCSCalledFlag = False
            PrintNSCalledFlag = False
            CalcGraphicsCalledFlag = False
        End If

    End Function

    '================== End of procedure ANALYSE =========================
    <ComVisible(True)>
    Public Function getVersion() As String
        ' Builds major.minor.build.private from the file version of this assembly.
        getVersion = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart & "." & _
       System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart & "." & _
       System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileBuildPart & "." & _
       System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FilePrivatePart
    End Function

    ''' <summary>
    ''' Returns inputs, shared globals and result arrays to their defaults. The constructor calls
    ''' it, so a new instance also clears the shared state.
    ''' </summary>
    <ComVisible(True)>
    Public Function reset() As Boolean

        On Error GoTo L0
        ' Errors are cleared first, so a run without failure leaves Error_Code 0.
        ClearErrorProps()

        outputReset()

        ' Clearing this flag makes the next analyse, printCS or printNS copy the buffered inputs
        ' again.
        GlobalVariablesWereSetFromInputPropertiesFlag = False
        AnalyseCalledFlag = False
        PrintCSCalledFlag = False
        PrintNSCalledFlag = False
        ' These are the bounds for Fire_xi, Fire_Mi and Fire_di (1 to 10) and for Fire_Ri (1 to
        ' 3).
        FireCalcPoints = 10
        FireCalcRPoints = 3
        CalcGraphicsCalledFlag = False
        NumberOfGraphicsPoints = 0

        ' Set here directly; SetGlobalsFromProps later replaces it with Run_ModifyMRCurve.
        Call_Modify_MRCurve = False


        'Default values variables
        ltypeofdeck = 0
        lcontype = 0
        lFbond_Lim = 0
        ' Defaults that are not zero: pdlim 40, spanType 2, curVersion 4, slab class "C30" with
        ' fcu 30, fire method 2 and period 60, mesh "A142" in one layer.
        lpdlim = 40
        ' spanType default 2 leaves span2 as given when analyse runs.
        lspantype = 2
        lspan = 0
        lspan1 = 0
        lspan2 = 0
        lpropWidth = 0
        lsupwidth = 0
        ' curVersion default 4, copied below into modGLB.curVersion and curProject.version.
        lcurVersion = 4
        lbar_a = 0
        lbar_Area_transv_reinf_concentr_load = 0
        lbar_apm = 0
        lbar_dia = 0
        lbar_py = 0
        lbar_yr = 0
        lVdove = 0
        ldeck_ap = 0
        ldeck_Em = 0
        ldeck_h = 0
        ldeck_Ix = 0
        ldeck_Kr = 0
        ldeck_Mr = 0
        ldeck_EIhog_k = 0
        ldeck_EIhog_m = 0
        ldeck_MrN = 0
        ldeck_MrP = 0
        ldeck_Prop = 0
        ldeck_Pw = 0
        ldeck_longShearMeth = 0
        ldeck_py = 0
        ldeck_pyR = 0
        ldeck_shutter = False
        ldeck_simplySupported = False
        ldeck_st = 0
        ldeck_t = 0
        ldeck_tauuRD = 0
        ldeck_tn = 0
        ldeck_wcr = 0
        ldeck_wt = 0
        ldeck_wtr = 0
        ldeck_yp = 0
        ldeck_PNA = 0
        lslab_alpha = 0
        ' Default class "C30" goes with fcu 30 two lines below.
        lslab_class = "C30"
        lslab_fck = 0
        lslab_fcu = 30
        lslab_h = 0
        lslab_hs = 0
        lslab_reinfType = 0
        lslab_rhoD = 0
        lslab_RhoS = 0
        lslab_rhoW = 0
        lslab_type = 0
        lfire_Meth = 2
        lfire_prd = 60
        lfire_prdmax = 0
        lfire_Pro = 0
        lmesh_A = 0
        lmesh_cover = 0
        lmesh_py = 0
        ' "A142" is also the value calculateMesh puts in place of an empty mesh_type.
        lmesh_type = "A142"
        lmesh_layer = 1
        lstud_dia = 0
        lstud_no = 0
        lstud_use = False
        llLoad_ilo = 0
        llLoad_ilc = 0
        llLoad_ilp = 0
        llLoad_scs = 0
        llLoad_sfi = 0
        llLoad_NFL = 0
        llLoad_cdL = 0
        llLoad_idL = 0
        llLoad_tdL = 0
        llLoad_cdLA = 0
        llLoad_idLA = 0
        llLoad_tdLA = 0
        llLoad_cdLnP = 0
        llLoad_cdLAnP = 0
        lpsf_dead = 0
        lpsf_FIRE = 0
        lpsf_live = 0
        lpsf_sdead = 0
        lCS_VS = 0
        lRun_ModifyMRCurve = False
        lEuropsf_gamma_C = 0
        lEuropsf_gamma_G = 0
        lEuropsf_gamma_M0 = 0
        lEuropsf_gamma_M1 = 0
        lEuropsf_gamma_Q = 0
        lEuropsf_gamma_S = 0
        lEuropsf_gamma_VS = 0
        lEuropsf_psi0 = 0
        lEuropsf_xi = 0

        ' Shared run flags and counters return to start values: InitFlag becomes True, the others
        ' False or 0.
        SFlag = 0
        FFlag = 0
        vFlag = 0
        pFlag = 0
        iStarting = False
        Starting = False
        nPoints = 0
        nDiv = 0
        InFlag = False
        AnFlag = False
        DataSaveD = False
        InitFlag = True
        ' NUMALR and NUMALL go through the Friend property setters here and are set again directly
        ' further down; both end at 0.
        NUMALR = 0
        NUMALL = 0
        Bond_Stat = 0
        UserselectedCalulateMinBar = False
        UserselectedCalulateMinMesh = False
        Pass = False
        SagFail = False
        HogFail = False
        High_Rot = False
        MaxRot = False
        NoSolution = False
        Limits = False
        Single_Span = False
        EndofDate = False
        Fibre_Fail = False
        lastR = False
        First_Pass = False
        LastStep = False
        modGLB.Out_fibre = False
        modGLB.OutputBendingDeflectionTable = False
        found = 0
        segS = 0
        nseg = 0
        Phi_Min_mom = 0
        Phi_Max_mom = 0
        max_strain = 0
        Phi_max = 0
        Max_Stat = 0
        SPAN3 = 0
        modGLB.NUMALL = 0
        modGLB.NUMALR = 0
        Bar.type = ""
        ' Bar and Mesh design methods both default to manual.
        Bar.Meth = ReinfDesignMethod.mdManual
        Punch.ds = 0
        Punch.W_total = 0
        Punch.VS = 0
        Punch.shearA = 0
        Punch.failLoad = ""
        Punch.loadType = 0
        Punch.punchVMax = 0
        Punch.punchVdes = 0
        Punch.nu_Rdmax = 0
        Punch.nu_Rdc = 0
        Punch.ShearA_conc = 0
        Punch.ShearA_control = 0
        Deck.br = 0
        Deck.class_Renamed = 0
        Deck.clearSpan = 0
        Deck.db = 0
        Deck.dc = 0
        Deck.dd = 0
        Deck.ds_M = 0
        Deck.ds_V = 0
        Deck.Fbar = 0
        Deck.Fcon = 0
        Deck.fdeck = 0
        Deck.grName = 0
        Deck.Indx = 0
        Deck.Ix_dyn = 0
        Deck.Ix_Long = 0
        Deck.Ix_mean = 0
        Deck.leff = 0
        Deck.Name = ""
        Deck.rho = 0
        Deck.Sx = 0
        Deck.z = 0
        Deck.Zx = 0
        Slab.clearSpan = 0
        Slab.fctm = 0
        Slab.Ix_dyn = 0
        Slab.Ix_Long = 0
        Slab.Ix_mean = 0
        Slab.Ixu = 0
        Slab.Ixc = 0
        Slab.leff = 0
        Slab.vcd = 0
        Fire.clearSpan = 0
        Fire.FIL1 = 0
        Fire.FIL2 = 0
        Fire.leff = 0
        Fire.Ma = 0
        Fire.Mhog = 0
        Fire.MposMax = 0
        Fire.Mr = 0
        Fire.Msag = 0
        Fire.SLW = 0
        Fire.upLift = 0

        modGLB.Out_fibre = False
        modGLB.OutputBendingDeflectionTable = False
        Mesh.dia = 0
        Mesh.Meth = ReinfDesignMethod.mdManual
        Mesh.msgDisplay = False

        Stud.pa1 = 0
        Stud.pa2 = 0
        Stud.pa = 0

        lLoad.ilc = 0
        lLoad.dlc = 0
        lLoad.dlcp = 0
        lLoad.dlcD = 0
        lLoad.dlcW = 0
        lLoad.dld = 0
        lLoad.Man = 0
        lLoad.MbN = 0
        lLoad.MaC = 0
        lLoad.MbC = 0
        lLoad.MaS = 0
        lLoad.MbS = 0
        lLoad.VaN = 0
        lLoad.VbN = 0
        lLoad.VaC = 0
        lLoad.VbC = 0
        lLoad.Vas = 0
        lLoad.VbS = 0
        lLoad.ssd = 0
        lLoad.reinft = 0
        Fire.ilo = 0
        Fire.ilp = 0
        lLoad.cdLnPcrit = 0
        lLoad.cdLPcrit = 0

        ufs.cs = 0
        ufs.ns = 0
        ufs.def = 0
        ufs.Fire = 0
        ufs.MAX = 0
        ufs.aa = 0
        ufs.aaP = 0
        ufs.aaN = 0
        ufs.bb = 0
        ufs.cc = 0
        ufs.dd = 0
        ufs.ee = 0
        ufs.ff = 0
        ufs.gg = 0
        ufs.hh = 0
        ufs.ii = 0
        ufs.jj = 0
        ufs.kk = 0
        ufs.ll = 0
        ufs.mm = 0
        ufs.nn = 0
        ufs.oo = 0
        ufs.pp = 0

        NS.udlT = 0
        NS.MrN = 0
        NS.MrP = 0
        NS.Vr = 0
        NS.Vrv = 0
        NS.Vrb = 0
        NS.VS = 0
        NS.Pw = 0
        NS.pdist = 0
        NS.def = 0
        NS.defA = 0
        NS.defD = 0
        NS.V_deck = 0
        NS.V_bar = 0
        NS.M_bar = 0
        NS.V_stud = 0
        NS.vc = 0
        NS.v = 0
        NS.VRc = 0
        NS.VRp = 0
        NS.tauRD = 0
        NS.kv = 0
        NS.eta = 0
        NS.defP = 0
        NS.defpr = 0
        NS.Vpr = 0
        NS.pb = 0
        NS.Man = 0
        NS.Map = 0
        NS.MaPn = 0
        NS.Vas = 0
        NS.Vaspr = 0
        NS.RLM = 0
        NS.RLP = 0
        NS.VaM = 0
        NS.xmP = 0
        NS.RcUP = 0
        NS.ManW = 0
        NS.VaW = 0
        NS.Av = 0
        NS.Lv = 0
        NS.MposMax = 0
        NS.DiposMax = 0
        NS.DAposMax = 0
        NS.DDposMax = 0

        CS.udlT = 0
        CS.MrN = 0
        CS.MrP = 0
        CS.Vr = 0
        CS.Vrv = 0
        CS.Vrb = 0
        CS.Pw = 0
        CS.pdist = 0
        CS.def = 0
        CS.def1 = 0
        CS.defA = 0
        CS.defD = 0
        CS.V_deck = 0
        CS.V_bar = 0
        CS.M_bar = 0
        CS.V_stud = 0
        CS.vc = 0
        CS.v = 0
        CS.VRc = 0
        CS.VRp = 0
        CS.tauRD = 0
        CS.kv = 0
        CS.eta = 0
        CS.defP = 0
        CS.defpr = 0
        CS.Vpr = 0
        CS.pv_Renamed = 0
        CS.pb = 0
        CS.Man = 0
        CS.Map = 0
        CS.MaPn = 0
        CS.Va = 0
        CS.Vas = 0
        CS.Vaspr = 0
        CS.RLM = 0
        CS.RLP = 0
        CS.VaM = 0
        CS.xmP = 0
        CS.RcUP = 0
        CS.ManW = 0
        CS.VaW = 0
        CS.Av = 0
        CS.Lv = 0
        CS.MposMax = 0
        CS.DiposMax = 0
        CS.DAposMax = 0
        CS.DDposMax = 0

        Mesh.limitCover = 0
        Mesh.CalculatedMesh = ""
        Bar.CalculatedBar = ""

        NS.pv_Renamed = 0

        ' Default graphics point count. CalcGraphics compares its request with nPoints to decide
        ' whether to rerun the analysis.
        nPoints = 51
        ' lcurVersion was set to 4 above, so both targets receive 4. A later curVersion reaches
        ' modGLB.curVersion through SetGlobalsFromProps.
        modGLB.curVersion = lcurVersion
        ' In this class curProject.version is set only here; SetGlobalsFromProps updates
        ' modGLB.curVersion but not this field.
        curProject.version = lcurVersion

        ' The load, normal-stage and construction-stage stores are reinitialised before main()
        ' runs.
        lLoad.Initialize()
        NS.Initialize()
        CS.Initialize()
        ' main() runs after the stores are initialised; SetGlobalsFromProps calls it again on the
        ' next copy.
        main()

        ' FireDataCount is zeroed again by ClearFireFibreData below.
        modglb.FireDataCount = 0

        ' These go through the Friend properties and repeat the direct assignments to
        ' Mesh.CalculatedMesh, Bar.CalculatedBar and Mesh.limitCover made above.
        mesh_CalculatedMesh = ""
        bar_CalculatedBar = ""
        mesh_limitCover = 0

        ' Load counters restart at slot 1. NUMALL and NUMALR were zeroed above and are set again
        ' by the next analyse.
        index_all = 1
        index_alr = 1
        index_point = 1

        ' The arrays filled by addFireFibreData and addFireData are emptied, so fresh data starts
        ' at slot 1.
        ClearFireFibreData()
        ClearFireData()

        ' While these arrays are Nothing, the fire index properties return 0 instead of raising.
        Fire.Rotation = Nothing
        Fire.Moment = Nothing
        Fire.eavv = Nothing
        Fire.curv = Nothing
        Fire.Force = Nothing
        Fire.ADefl = Nothing
        Fire.mom = Nothing
        Fire.Adj_mom = Nothing
        Fire.xi = Nothing
        Fire.Ri = Nothing
        Fire.Mi = Nothing
        Fire.di = Nothing
        Fire.FBond = Nothing

        ' InitFlag is True again at the end, whatever main() left in it.
        InitFlag = True

        Return True
' An exception part-way through leaves the state only partly reset, and the method returns False.
L0:     Error_Code = Err.Number
        Error_Message = Err.Description
        Error_Source = "Method: reset"

        Return False

    End Function

    ''' <summary>
    ''' Runs the construction-stage part of the analysis. Success is judged by Error_Code, not the
    ''' exit flag, and AnalyseCalledFlag is left as it was. It does not recount loads, map iLocale
    ''' or set Fibre.Flag, so it uses what the last analyse or reset left.
    ''' </summary>
    <ComVisible(True)>
    Public Function printCS() As Boolean
        ' Unlike analyse, the error clear happens before the copy of inputs.
        ClearErrorProps()
        If Not GlobalVariablesWereSetFromInputPropertiesFlag Then
            SetGlobalsFromProps()
            GlobalVariablesWereSetFromInputPropertiesFlag = True
        End If

        Dim ExitFlag As Boolean
        modANAL.Analyse(ExitFlag, "CONS")
        ' Any error left by the analysis counts as failure and clears every "called" flag.
        If Error_Code = 0 Then
            PrintCSCalledFlag = True
            Return True
        Else
            AnalyseCalledFlag = False
            PrintCSCalledFlag = False
            PrintNSCalledFlag = False
            CalcGraphicsCalledFlag = False
            Return False
        End If
    End Function

    ''' <summary>
    ''' Runs the normal-stage part, with the same success rule and the same reliance on the last
    ''' analyse as printCS.
    ''' </summary>
    <ComVisible(True)>
    Public Function printNS() As Boolean
        ClearErrorProps()
        If Not GlobalVariablesWereSetFromInputPropertiesFlag Then
            SetGlobalsFromProps()
            GlobalVariablesWereSetFromInputPropertiesFlag = True
        End If

        Dim ExitFlag As Boolean
        modANAL.Analyse(ExitFlag, "NORM")
        ' InitFlag is set True after the normal-stage run, whatever the outcome.
        InitFlag = True
        If Error_Code = 0 Then
            PrintNSCalledFlag = True
            Return True
        Else
            AnalyseCalledFlag = False
            PrintCSCalledFlag = False
            PrintNSCalledFlag = False
            CalcGraphicsCalledFlag = False
            Return False
        End If
    End Function

    ''' <summary>
    ''' bar_dia = 1 requests a calculated bar size. The flag records the request and the value
    ''' becomes 6 as the starting size. Because the property now holds 6, a second analyse without a
    ''' new bar_dia turns the flag off.
    ''' </summary>
    Private Sub calculateBarDia()

        ' Example: bar_dia 1 sets the flag and stores 6; bar_dia 10 clears the flag and stays 10.
        If bar_dia = 1 Then
            UserselectedCalulateMinBar = True
        Else
            UserselectedCalulateMinBar = False

        End If
        If bar_dia = 1 Then
            ' Assigning through the property writes lbar_dia, which SetGlobalsFromProps has
            ' already copied.
            bar_dia = 6
        End If

    End Sub

    ''' <summary>
    ''' An empty mesh_type requests a calculated mesh and is replaced by "A142", the reset default.
    ''' A second analyse without a new mesh_type therefore turns the flag off.
    ''' </summary>
    Private Sub calculateMesh()

        ' Example: mesh_type "" sets the flag and becomes "A142"; "A193" clears the flag and
        ' stays.
        If mesh_type = "" Then
            UserselectedCalulateMinMesh = True
        Else
            UserselectedCalulateMinMesh = False

        End If
        If mesh_type = "" Then
            mesh_type = "A142"
        End If
    End Sub
    Public Property ns_pv() As Single
        Get
            ' Backed by NS.pv_Renamed, which reset zeroes.
            ns_pv = modGLB.NS.pv_Renamed
        End Get
        Friend Set(ByVal Value As Single)
            modGLB.NS.pv_Renamed = Value
        End Set
    End Property

    ''' <summary>
    ''' Clears the shared error state. Most public members call it first.
    ''' </summary>
    Private Sub ClearErrorProps()
        ' Writes the modGLB fields directly rather than through the Friend setters; the effect is
        ' the same.
        modglb.lError_Code = 0
        modglb.lError_Message = ""
        modglb.lError_Source = ""
    End Sub

    <ComVisible(True)>
    Public Function CalcGraphics(ByVal NumberOfPoints As Integer) As Boolean
        ' The state before the call is saved so that any runs done here can be undone by repeating
        ' the earlier ones at the end.
        Dim savedAnalyseCalledFlag As Boolean = AnalyseCalledFlag
        ' Saved before any run, since analyse and the print methods change these flags.
        Dim savedPrintCSCalledFlag As Boolean = PrintCSCalledFlag
        Dim savedPrintNSCalledFlag As Boolean = PrintNSCalledFlag
        ' savednPoints is the count in force before this call; it decides the rerun and is
        ' restored at the end.
        Dim savednPoints As Integer = nPoints
        Dim needToAnalyse As Boolean = False

        ' The Eurocode curves are read from the analysis results, so with no analyse since the
        ' last reset or failure it runs first (it also sets curProject.icode).
        If Not savedAnalyseCalledFlag And lcurProject_icode = design_code.EC3_EC4 Then
            ' InitFlag is set True before each analyse this method triggers.
            InitFlag = True
            ' A failed analyse returns False here; analyse has already cleared
            ' CalcGraphicsCalledFlag.
            If Not analyse() Then Return False
        End If

        ' BS5950 fills 1-based arrays with slot 0 unused. The Eurocode branch below fills 0-based
        ' arrays.
        If curProject.icode = design_code.BS5950 Then

            ' Exactly 51 points reads NS.xi, NS.Mi, NS.Vi, NS.defii and NS.defAi point for point,
            ' so they must hold entries 1 to 51. Any other count takes the interpolating branch
            ' below.
            If NumberOfPoints = 51 Then
                ' Error trapping starts here, and the run that the request needs is done before
                ' the arrays are filled from its results.
                On Error GoTo L0
                ' The flag stays False until the end, so any failure below leaves the index
                ' properties reporting that CalcGraphics has not been called.
                CalcGraphicsCalledFlag = False
                ClearErrorProps()

                If NumberOfPoints <= 0 Then
                    Error_Code = -2147219498
                    Error_Message = "NumberOfPoints value should be greater than 0."
                    Error_Source = "Method: CalcGraphics"
                    Return False
                End If

                ' A rerun is needed when the request differs from nPoints, or when analyse has not
                ' succeeded since the last reset or failure.
                If savednPoints <> NumberOfPoints Then
                    ' Example: nPoints 51, as reset leaves it, plus a successful analyse means no
                    ' rerun in this branch.
                    needToAnalyse = True
                ElseIf Not savedAnalyseCalledFlag Then
                    needToAnalyse = True
                End If

                ' nPoints is switched to the request for this run and restored at the end of the
                ' method.
                If needToAnalyse Then
                    InitFlag = True
                    nPoints = NumberOfPoints
                    If Not analyse() Then Return False
                End If

                ' ReDim without Preserve discards the previous curves; N + 1 slots, with slot 0
                ' left 0.
                ReDim tMa(NumberOfPoints)
                ReDim tVa(NumberOfPoints)
                ReDim Positiona(NumberOfPoints)
                ReDim DefTa(NumberOfPoints)

                Dim MomCurvea(NumberOfPoints) As Single
                Dim MomDefa(NumberOfPoints) As Single
                Dim DeflectionFromPY(NumberOfPoints) As Double
                ' The locals L and span hide the class properties of the same names. Here span is
                ' Slab.Leff, not the span input.
                Dim L As Single
                Dim span As Single
                Dim EI As Single
                Dim ii As Integer
                Dim MomDefTemp As Single
                Dim x As Single

                L = Slab.clearSpan
                span = Slab.Leff
                ' EI is a normaliser, not a stiffness. It equals MomDefTemp at x = span / 2, so
                ' MomDefTemp / EI is 1 at mid-span and 0 at both supports. Example: for span 4
                ' both come to about 3.333E+09.
                EI = 0.013020833333333334 * span * ((span * 1000) ^ 3)

                For ii = 1 To NumberOfPoints
                    ' x is read from NS.xi, so the deflection shape follows the analysis points,
                    ' while Positiona below is an even grid.
                    x = NS.xi(ii)
                    ' MomDefTemp is x(span^3 - 2·span·x^2 + x^3)/24, the uniform-load shape of a
                    ' simply supported span, with x in the units of span. The 1000^3 matches the
                    ' (span * 1000)^3 in EI.
                    MomDefTemp = -0.041666666666666664 * (2 * span * x ^ 3 - x ^ 4 - span ^ 3 * x) * 1000 ^ 3
                    ' This spreads the single value NS.defpr along that curve, reaching NS.defpr
                    ' at mid-span.
                    DeflectionFromPY(ii) = MomDefTemp / EI * NS.defpr ' define = PY * MOMDEF /EI

                Next ii

                For ii = 1 To NumberOfPoints
                    ' Equal spacing from 0 to span. Example: 51 points over span 5 gives a step of
                    ' 0.1 and Positiona(51) = 5.
                    Positiona(ii) = (span / (NumberOfPoints - 1)) * (ii - 1)
                    ' Total deflection adds three parts point for point: NS.defii, NS.defAi and
                    ' the spread of NS.defpr.
                    DefTa(ii) = NS.defii(ii) + NS.defAi(ii) + DeflectionFromPY(ii)

                    ' Moment is stored with its sign reversed relative to NS.Mi, and tM returns it
                    ' unchanged.
                    tMa(ii) = -NS.Mi(ii)
                    tVa(ii) = NS.Vi(ii)
                Next ii


                ' With no loads counted at the last analyse, the curves above are replaced by
                ' closed forms built from NS.Va. These are the counts analyse set, not the add
                ' counters.
                If NUMALL = 0 And NUMALR = 0 Then
                    ' EI is recomputed with the same formula and gives the same value.
                    EI = 0.013020833333333334 * span * ((span * 1000) ^ 3)
                    For ii = 1 To NumberOfPoints
                        ' x here is the even grid, not NS.xi.
                        x = (span / (NumberOfPoints - 1)) * (ii - 1)
                        ' The moment is -(Va·x - Va·x²/span). Example: span 5, Va 10, mid-span
                        ' gives 12.5 - 25 = -12.5, that is -Va·span/4.
                        tMa(ii) = (NS.Va / span) * (x ^ 2) - (NS.Va * x)
                        ' Shear falls linearly from +Va at x = 0, through 0 at mid-span, to -Va at
                        ' x = span.
                        tVa(ii) = (1 - ((2 * x) / span)) * NS.Va
                        MomDefTemp = -0.041666666666666664 * (2 * span * x ^ 3 - x ^ 4 - span ^ 3 * x) * 1000 ^ 3
                        ' Same normalised shape as above, scaled by NS.defpr + NS.def + NS.defA,
                        ' so mid-span deflection equals that sum.
                        DefTa(ii) = MomDefTemp / EI * (NS.defpr + NS.def + NS.defA)
                    Next ii
                End If
            Else
                On Error GoTo L0
                CalcGraphicsCalledFlag = False
                ClearErrorProps()

                ' Reachable in this branch: a count of 0 or less is refused before any run.
                If NumberOfPoints <= 0 Then
                    Error_Code = -2147219498
                    Error_Message = "NumberOfPoints value should be greater than 0."
                    Error_Source = "Method: CalcGraphics"
                    Return False
                End If

                If savednPoints <> NumberOfPoints Then
                    ' Example: nPoints 51 and a request for 101 forces a rerun with nPoints 101.
                    needToAnalyse = True
                ElseIf Not savedAnalyseCalledFlag Then
                    needToAnalyse = True
                End If

                If needToAnalyse Then
                    InitFlag = True
                    nPoints = NumberOfPoints
                    If Not analyse() Then Return False
                End If

                ' Helper whose SimpleInterpolation calls below return their result through
                ' found_len.
                Dim objclsUlts As New pelnoRo.lorvaraEurocodeSupportCalcs.lorvara_cls_utils

                ReDim tMa(NumberOfPoints)
                ReDim tVa(NumberOfPoints)
                ReDim Positiona(NumberOfPoints)
                ReDim DefTa(NumberOfPoints)

                Dim MomCurvea(NumberOfPoints) As Single
                Dim MomDefa(NumberOfPoints) As Single
                Dim DeflectionFromPY(NumberOfPoints) As Double
                Dim L As Single
                Dim span As Single
                Dim EI As Single
                Dim ii As Integer
                Dim x As Single
                Dim MomDefTemp As Single
                Dim ArrayPositiona() As Double
                Dim dx As Double


                L = Slab.clearSpan
                span = Slab.Leff

                ' Spacing is Leff / (NumberOfPoints - 1). Example: Leff 6 with 61 points gives
                ' 0.1.
                dx = Slab.Leff / (NumberOfPoints - 1)

                ' N + 1 slots; the loop fills 0 to N - 1 and slot N stays 0.
                ReDim ArrayPositiona(NumberOfPoints)
                ArrayPositiona(0) = 0

                ' ArrayPositiona is filled from slot 0 with running sums of dx.
                Dim iitest As Integer
                For iitest = 0 To NumberOfPoints - 1
                    If iitest > 0 Then
                        ' Example: dx 0.1 gives 0, 0.1, 0.2 and so on as running sums, so the last
                        ' filled slot is Leff up to rounding.
                        ArrayPositiona(iitest) = ArrayPositiona(iitest - 1) + dx
                    End If
                Next


                EI = 0.013020833333333334 * span * ((span * 1000) ^ 3)

                For ii = 1 To NumberOfPoints
                    ' Slot ii - 1 pairs grid point ii with the 1-based output arrays.
                    x = ArrayPositiona(ii - 1)
                    MomDefTemp = -0.041666666666666664 * (2 * span * x ^ 3 - x ^ 4 - span ^ 3 * x) * 1000 ^ 3
                    DeflectionFromPY(ii) = MomDefTemp / EI * NS.defpr ' define = PY * MOMDEF /EI

                Next ii
                Dim found_len As Double

                ' Slot 0 of each output array stays 0 and is never read by the index properties.
                tMa(0) = 0
                tVa(0) = 0
                For ii = 1 To NumberOfPoints
                    ' Positiona uses a product while ArrayPositiona uses a running sum, so the two
                    ' can differ in the last digits.
                    Positiona(ii) = (span / (NumberOfPoints - 1)) * (ii - 1)
                    ' Results are read at grid positions from the NS arrays, which are laid out
                    ' along NS.xi rather than along this grid.
                    objclsUlts.SimpleInterpolation(ArrayPositiona(ii - 1), NS.xi, NS.defii, found_len)
                    ' found_len is passed to SimpleInterpolation and read back as its result.
                    DefTa(ii) = found_len + DeflectionFromPY(ii)
                    objclsUlts.SimpleInterpolation(ArrayPositiona(ii - 1), NS.xi, NS.defAi, found_len)
                    DefTa(ii) = DefTa(ii) + found_len

                    found_len = 0
                    objclsUlts.SimpleInterpolation(ArrayPositiona(ii - 1), NS.xi, NS.Mi, found_len)
                    ' Moment sign is reversed, as in the 51-point branch.
                    tMa(ii) = -found_len
                    objclsUlts.SimpleInterpolation(ArrayPositiona(ii - 1), NS.xi, NS.Vi, found_len)
                    tVa(ii) = found_len
                Next ii

                ' Same closed-form replacement as in the 51-point branch, used when no loads were
                ' counted.
                If NUMALL = 0 And NUMALR = 0 Then
                    EI = 0.013020833333333334 * span * ((span * 1000) ^ 3)
                    For ii = 1 To NumberOfPoints
                        x = (span / (NumberOfPoints - 1)) * (ii - 1)
                        tMa(ii) = (NS.Va / span) * (x ^ 2) - (NS.Va * x)
                        tVa(ii) = (1 - ((2 * x) / span)) * NS.Va
                        MomDefTemp = -0.041666666666666664 * (2 * span * x ^ 3 - x ^ 4 - span ^ 3 * x) * 1000 ^ 3
                        DefTa(ii) = MomDefTemp / EI * (NS.defpr + NS.def + NS.defA)
                    Next ii
                End If
            End If
        ElseIf curProject.icode = design_code.EC3_EC4 Then

            ' Eurocode curves are taken from element results in rslt_pim and resampled onto
            ' NumberOfPoints evenly spaced positions from 0. This branch traps no errors.
            Dim dx_EC As Double
            Dim PositionZX() As Double = Nothing
            Dim DispXZEC2() As Object
            Dim found_return As Double
            Dim iEC As Integer

            ' Same spacing rule as BS5950: Leff 6 with 61 points gives 0.1, and the last point
            ' lands on Leff.
            dx_EC = Slab.Leff / (NumberOfPoints - 1)
            ' PositionZX holds N positions, slots 0 to N - 1.
            ReDim PositionZX(NumberOfPoints - 1)

            'ULS
            Dim count_PIMM_zM As Integer = rslt_pim.slab_res1_uls_lc1.element_centroid_from_origin.Count
            Dim Arr_num_value_of_M_LC1() As Object = Nothing
            Dim Arr_num_value_of_V_LC1() As Object = Nothing
            Dim Arr_num_value_of_M_LC2() As Object = Nothing
            Dim Arr_num_value_of_V_LC2() As Object = Nothing
            Dim Arr_num_pos_of_ELE_LC2() As Object = Nothing
            Dim Arr_num_pos_of_ELE_LC1() As Object = Nothing

            ' All six buffers are sized from the load-case-1 centroid count. Load case 2 must
            ' carry no more moment or shear values than that, or CopyTo raises.
            ReDim Arr_num_value_of_M_LC1(count_PIMM_zM - 1)
            ReDim Arr_num_value_of_V_LC1(count_PIMM_zM - 1)
            ReDim Arr_num_value_of_M_LC2(count_PIMM_zM - 1)
            ReDim Arr_num_value_of_V_LC2(count_PIMM_zM - 1)
            ReDim Arr_num_pos_of_ELE_LC2(count_PIMM_zM - 1)
            ReDim Arr_num_pos_of_ELE_LC1(count_PIMM_zM - 1)

            ' CopyTo fills the buffers from slot 0 in element order.
            rslt_pim.slab_res1_uls_lc1.M_des.CopyTo(Arr_num_value_of_M_LC1)
            rslt_pim.slab_res1_uls_lc1.V_des.CopyTo(Arr_num_value_of_V_LC1)

            rslt_pim.slab_res2_uls_lc2.M_des.CopyTo(Arr_num_value_of_M_LC2)
            rslt_pim.slab_res2_uls_lc2.V_des.CopyTo(Arr_num_value_of_V_LC2)

            rslt_pim.slab_res1_uls_lc1.element_centroid_from_origin.CopyTo(Arr_num_pos_of_ELE_LC1)
            ' Load case 2 reuses the load-case-1 centroid positions, so both cases are read on one
            ' element layout.
            For iEC = 0 To Arr_num_pos_of_ELE_LC1.Length - 1
                Arr_num_pos_of_ELE_LC2(iEC) = Arr_num_pos_of_ELE_LC1(iEC)
            Next

            Dim clsUlts As New pelnoRo.lorvaraEurocodeSupportCalcs.lorvara_cls_utils

            ' Eurocode arrays have N slots, 0 to N - 1; tV and tM read Index - 1.
            ReDim tMa(NumberOfPoints - 1)
            ReDim tVa(NumberOfPoints - 1)

            PositionZX(0) = 0

            Dim iiz As Integer

            For iiz = 0 To NumberOfPoints - 1
                ' Example: Leff 6 and 61 points give 0, 0.1, and so on, reaching about 6 at slot
                ' 60.
                If iiz > 0 Then PositionZX(iiz) = PositionZX(iiz - 1) + dx_EC
            Next

            For iiz = 0 To NumberOfPoints - 1
                ' The load case whose design moment equals NS.Map is the one plotted. Any other
                ' value falls back to load case 1.
                If NS.Map = NS.Map2_EC Then
                    clsUlts.SimpleInterpolation(PositionZX(iiz), Arr_num_pos_of_ELE_LC2, Arr_num_value_of_M_LC2, found_return)
                Else
                    clsUlts.SimpleInterpolation(PositionZX(iiz), Arr_num_pos_of_ELE_LC2, Arr_num_value_of_M_LC1, found_return)
                End If
                ' Moment sign is reversed, matching the BS5950 branches.
                tMa(iiz) = -found_return

                If iiz < NumberOfPoints Then
                    ' Shear picks its load case by comparing NS.Va with NS.Va2_EC. Moment and
                    ' shear can therefore come from different load cases.
                    If NS.Va = NS.Va2_EC Then
                        clsUlts.SimpleInterpolation(PositionZX(iiz), Arr_num_pos_of_ELE_LC2, Arr_num_value_of_V_LC2, found_return)
                    Else
                        clsUlts.SimpleInterpolation(PositionZX(iiz), Arr_num_pos_of_ELE_LC2, Arr_num_value_of_V_LC1, found_return)
                    End If
                    tVa(iiz) = found_return
                End If
            Next


            'SLS
            Dim count_PIMM_pos As Integer = rslt_pim.slab_res3_sls_deflection_imposed_occupancy_partitions.element_centroid_from_origin.Count

            Dim Arr_num_pos_ELE_PIMM() As Object = Nothing
            ReDim Arr_num_pos_ELE_PIMM(count_PIMM_pos - 1)
            rslt_pim.slab_res3_sls_deflection_imposed_occupancy_partitions.element_centroid_from_origin.CopyTo(Arr_num_pos_ELE_PIMM)

            ReDim DefTa(NumberOfPoints - 1)

            Dim v_creep_contrib_only(count_PIMM_pos - 1) As Object
            Dim v_elast_shrink_SLS(count_PIMM_pos - 1) As Object
            Dim v_prop_rem(count_PIMM_pos - 1) As Object
            Dim iiR As Integer

            ' The loop runs over NS.defii, but the buffers have one slot per SLS centroid.
            ' NS.defii must not exceed that count, and NS.defAi and NS.defPropRem must be at least
            ' as long as NS.defii.
            For iiR = 0 To NS.defii.Length - 1
                ' Each value is boxed so these arrays match the Object arrays the interpolation is
                ' given.
                v_creep_contrib_only(iiR) = CType(NS.defii(iiR), Object)
                v_elast_shrink_SLS(iiR) = CType(NS.defAi(iiR), Object)
                v_prop_rem(iiR) = CType(NS.defPropRem(iiR), Object)
            Next
            ' The sum array matches the buffer length, one slot per SLS centroid.
            Dim v_defii_defAi__defPP_sum(v_creep_contrib_only.Length - 1) As Object
            For iiR = 0 To v_creep_contrib_only.Length - 1
                ' With Option Strict Off the boxed values add late-bound, giving the per-element
                ' sum of the three deflection parts.
                v_defii_defAi__defPP_sum(iiR) =
                    v_creep_contrib_only(iiR) + v_elast_shrink_SLS(iiR) + v_prop_rem(iiR)
            Next

            ReDim DefTa(NumberOfPoints - 1)

            For iEC = 0 To NumberOfPoints - 1
                ' Positions and values are the SLS centroid list and the summed deflections.
                clsUlts.SimpleInterpolation(PositionZX(iEC), Arr_num_pos_ELE_PIMM, v_defii_defAi__defPP_sum, found_return)
                ' The interpolated deflection is multiplied by 1000 before storage. DefT later
                ' returns it negated.
                DefTa(iEC) = found_return * 1000
            Next

            ' DispXZEC2 copies the centroid positions so they can serve as the value array below.
            ReDim DispXZEC2(Arr_num_pos_ELE_PIMM.Length - 1)

            For iiR = 0 To Arr_num_pos_ELE_PIMM.Length - 1
                DispXZEC2(iiR) = Arr_num_pos_ELE_PIMM(iiR)
            Next


            ReDim Positiona(NumberOfPoints - 1)
            Dim found_returnP As Double = 0.0#
            Dim iiP As Integer

            For iiP = 0 To NumberOfPoints - 1
                ' Centroid positions interpolated against themselves, so Positiona follows the
                ' centroid list, not the grid values directly.
                clsUlts.SimpleInterpolation(PositionZX(iiP), Arr_num_pos_ELE_PIMM, DispXZEC2, found_returnP)
                Positiona(iiP) = found_returnP
            Next
        End If

        ' Set before the repeat runs below; the index properties use it as their upper bound.
        NumberOfGraphicsPoints = NumberOfPoints
        ' After a rerun with another point count, the earlier nPoints is put back. Each of
        ' analyse, printCS and printNS that had succeeded before is run again, so the global
        ' results match their state before this call. If one of them fails, the method returns
        ' False and CalcGraphicsCalledFlag stays False.
        If needToAnalyse And (savedAnalyseCalledFlag Or savedPrintCSCalledFlag Or savedPrintNSCalledFlag) Then
            ' nPoints goes back first, so the repeated runs use the earlier count.
            nPoints = savednPoints
            InitFlag = True
            If savedAnalyseCalledFlag Then
                If Not analyse() Then Return False
            End If
            If savedPrintCSCalledFlag Then
                If Not printCS() Then Return False
            End If
            If savedPrintNSCalledFlag Then
                If Not printNS() Then Return False
            End If
        End If
        ' Reached only when every run succeeded; this is the one place in this class where the
        ' flag becomes True.
        CalcGraphicsCalledFlag = True
        Return True

' Errors trapped after On Error in either BS5950 branch land here, with the runtime error
' recorded.
L0:     Error_Code = Err.Number
        Error_Message = Err.Description
        Error_Source = "Method: CalcGraphics"
        Return False

    End Function

    ''' <summary>
    ''' Copies every buffered input into the shared globals in one pass.
    ''' </summary>
    Private Sub SetGlobalsFromProps()
        ' Order matters only around main(): the first group is set before it runs.
        modGLB.typeofdeck = ltypeofdeck
        modGLB.conType = lcontype
        modGLB.FBond_Lim = lFBond_Lim
        modGLB.pdlim = lpdlim
        ' lspantype is lspanType; names ignore case.
        modGLB.SpanType = lspantype
        modglb.SPAN = lspan
        modglb.SPAN1 = lspan1
        modglb.SPAN2 = lspan2
        modGLB.propWidth = lpropWidth
        modGLB.SupWidth = lsupwidth
        modGLB.curVersion = lcurVersion
        ' main() runs after the span and version values are set and before the remaining groups.
        ' Any value main sets for those later groups is overwritten by the assignments below.
        main()

        Bar.A = lbar_a
        Bar.Apm = lbar_apm
        ' Bar.dia gets the value before calculateBarDia changes the property, so bar_dia 1 reaches
        ' Bar.dia as 1.
        Bar.dia = lbar_dia
        Bar.py = lbar_py
        Bar.yr = lbar_yr
        modglb.Vdove = lVdove

        ' Deck inputs are copied one to one, apart from tauuRD, shutter and simplySupported.
        Deck.Ap = ldeck_ap
        Deck.Ape = ldeck_ape
        Deck.Em = ldeck_Em
        Deck.h = ldeck_h
        Deck.Ix = ldeck_Ix
        Deck.Kr = ldeck_Kr
        Deck.Mr = ldeck_Mr
        Deck.EIhog_k = ldeck_EIhog_k
        Deck.EIhog_m = ldeck_EIhog_m
        Deck.MrN = ldeck_MrN
        Deck.MrP = ldeck_MrP
        Deck.Prop = ldeck_Prop
        Deck.Pw = ldeck_Pw
        ' Single to Deck.LongShearMeth.
        Deck.LongShearMeth = ldeck_longShearMeth
        Deck.py = ldeck_py
        Deck.pyR = ldeck_pyR
        ' deck_shutter and deck_simplySupported feed analysis options, not Deck fields.
        AnOptions.PermanentFormwork = ldeck_shutter
        AnOptions.SimplySupportedCS = ldeck_simplySupported
        Deck.st = ldeck_st
        Deck.t = ldeck_t
        ' deck_tauuRD is stored as Deck.tau.
        Deck.tau = ldeck_tauuRD
        Deck.tn = ldeck_tn
        Deck.wcr = ldeck_wcr
        Deck.wt = ldeck_wt
        Deck.wtr = ldeck_wtr
        Deck.yp = ldeck_yp
        Deck.PNA = ldeck_PNA
        Deck.bearingW = ldeck_bearingW
        Deck.intRadius = ldeck_intRadius
        Deck.MfRd = ldeck_MfRd
        Deck.MplRd = ldeck_MplRd
        Deck.FibreDataRefYield = ldeck_FibreDataRefYield
        Deck.Ixh = ldeck_Ixh
        Deck.WCC = ldeck_WCC


        Slab.alpha = lslab_alpha
        Slab.class_Renamed = lslab_class
        Slab.fck = lslab_fck
        Slab.fcu = lslab_fcu
        Slab.h = lslab_h
        Slab.hs = lslab_hs
        Slab.reinfType = lslab_reinfType
        Slab.rhoD = lslab_rhoD
        Slab.RhoS = lslab_RhoS
        Slab.rhoW = lslab_rhoW
        Slab.type = lslab_type

        Fire.Meth = lfire_Meth
        Fire.prd = lfire_prd
        Fire.prdMax = lfire_prdmax
        Fire.Pro = lfire_Pro

        Mesh.A = lmesh_A
        Mesh.cover = lmesh_cover
        Mesh.py = lmesh_py
        ' Mesh.type gets the value before calculateMesh runs, so an empty mesh_type arrives here
        ' empty.
        Mesh.type = lmesh_type
        Mesh.layer = lmesh_layer

        Stud.dia = lstud_dia
        Stud.No = lstud_no
        Stud.Use = lstud_use

        lLoad.ilo = llLoad_ilo
        ' This copy is what makes a value set through lLoad_ilc read back.
        lLoad.ilc = llLoad_ilc
        lLoad.ilp = llLoad_ilp
        lLoad.scs = llLoad_scs
        lLoad.sfi = llLoad_sfi
        lLoad.NFL = llLoad_NFL
        lLoad.cdL = llLoad_cdL
        lLoad.idL = llLoad_idL
        lLoad.tdL = llLoad_tdL
        lLoad.cdLA = llLoad_cdLA
        lLoad.idLA = llLoad_idLA
        lLoad.tdLA = llLoad_tdLA
        lLoad.cdLnP = llLoad_cdLnP
        lLoad.cdLAnP = llLoad_cdLAnP

        UKpsf.dead = lpsf_dead
        UKpsf.Fire = lpsf_FIRE
        UKpsf.live = lpsf_live
        UKpsf.sdead = lpsf_sdead

        Europsf.gamg = lEuropsf_gamma_G
        Europsf.gamq = lEuropsf_gamma_Q
        Europsf.gamm0 = lEuropsf_gamma_M0
        Europsf.gamm1 = lEuropsf_gamma_M1
        Europsf.gamc = lEuropsf_gamma_C
        Europsf.gams = lEuropsf_gamma_S
        Europsf.gamma_VS = lEuropsf_gamma_VS
        Europsf.xi = lEuropsf_xi
        Europsf.psi0 = lEuropsf_psi0
        Europsf.psi1 = lEuropsf_psi1
        Europsf.psi2 = lEuropsf_psi2

        ' CS.VS is the one construction-stage field filled from an input.
        CS.VS = lCS_VS
        Call_Modify_MRCurve = lRun_ModifyMRCurve

        AnOptions.IEMflag = liem_flag
        ' The design code is copied last. The index properties and CalcGraphics choose their array
        ' layout from curProject.icode, so curProject_iCode takes effect only through this copy.
        curProject.icode = lcurProject_icode

    End Sub

End Class
End Namespace
