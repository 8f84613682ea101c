' Slab-design helpers working on shared module-level records (Mesh, Bar, Slab, Deck, Fire, ufs,
' NS, CS), which pass results between routines instead of through return values. MinimumMesh picks
' the required mesh, either directly from SelectMesh or from MinMeshUsingSimpleMethod, which tries
' standard meshes in rising size until chkFire and chkCoverSMD both pass. MinBarfromFire works the
' same way over bar diameters. Every trial reads the fire result from ufs.Fire and sets it back to
' 0 before the next trial. Other routines map mesh designations to wire diameter and area, look up
' stud values, compute reinforcement self-weight and zero all outputs before a run.
Option Explicit On
Imports System.Math
Imports pelnoRo.lorvaraEurocodeLibrary

Module modUTIL

    ''' <summary>
    ''' Any runtime error raised inside SetConcPro is swallowed by Resume Next, and bad_data is
    ''' still cleared.
    ''' </summary>
    Sub ConcProp()
        On Error Resume Next
        SetConcPro()
        bad_data = 0
    End Sub
    ''' <summary>
    ''' Diameter is set first from the designation, so the later rewrite of a single-layer type to
    ''' its "2x" form does not change it; a designation matching no case leaves dia and A as they
    ''' were.
    ''' </summary>
    Sub getMeshdia()
        If Mesh.type = "A98" Then Mesh.dia = 5
        If Mesh.type = "A142" Then Mesh.dia = 6
        If Mesh.type = "A193" Then Mesh.dia = 7
        If Mesh.type = "A252" Then Mesh.dia = 8
        If Mesh.type = "A393" Then Mesh.dia = 10

        If Mesh.type = "2xA142" Then Mesh.dia = 6
        If Mesh.type = "2xA193" Then Mesh.dia = 7
        If Mesh.type = "2xA252" Then Mesh.dia = 8
        If Mesh.type = "2xA393" Then Mesh.dia = 10

        ' The area is the number in the designation, doubled when two layers are used; for example
        ' "A252" with Mesh.layer = 2 ends as type "2xA252", A = 504, dia = 8.
        Select Case Mesh.type
            Case "A98"
                If Mesh.layer = 1 Then
                    Mesh.A = 98
                Else
                    Mesh.A = 196
                    Mesh.type = "2xA98"
                End If
            Case "A142"
                If Mesh.layer = 1 Then
                    Mesh.A = 142
                Else
                    Mesh.A = 284
                    Mesh.type = "2xA142"
                End If
            Case "A193"
                If Mesh.layer = 1 Then
                    Mesh.A = 193
                Else
                    Mesh.A = 386
                    Mesh.type = "2xA193"
                End If
            Case "A252"
                If Mesh.layer = 1 Then
                    Mesh.A = 252
                Else
                    Mesh.A = 504
                    Mesh.type = "2xA252"
                End If
            Case "A393"
                If Mesh.layer = 1 Then
                    Mesh.A = 393
                Else
                    Mesh.A = 786
                    Mesh.type = "2xA393"
                End If
            Case "2xA142"
                Mesh.A = 284
            Case "2xA193"
                Mesh.A = 386
            Case "2xA252"
                Mesh.A = 504
            Case "2xA393"
                Mesh.A = 786
        End Select

    End Sub
    ''' <summary>
    ''' Scans from index 1, so element 0 is ignored; ties keep the first position found, and if the
    ''' array holds only index 0 Valmax stays negative infinity and Pos_max is left unchanged. Pos
    ''' needs at least as many elements as yy.
    ''' </summary>
    Sub FindMax(ByVal yy() As Single, ByVal Pos() As Single, ByRef Valmax As Single, ByRef Pos_max As Single)
        Dim i As Single
        Valmax = Single.NegativeInfinity
        For i = 1 To UBound(yy)
            If yy(i) > Valmax Then
                Valmax = yy(i)
                Pos_max = Pos(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirror of FindMax: the ByRef outputs receive the smallest value from index 1 upward and its
    ''' position, despite their names.
    ''' </summary>
    Sub FindMin(ByVal Mat1() As Single, ByVal Posi() As Single, ByRef Valmax As Single, ByRef Position_max As Single)
        Dim i As Single
        Valmax = Single.PositiveInfinity
        For i = 1 To UBound(Mat1)
            If Mat1(i) < Valmax Then
                Valmax = Mat1(i)
                Position_max = Posi(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' On a tie the second argument is returned; neither argument is modified although passed
    ''' ByRef.
    ''' </summary>
    Public Function MAX(ByRef A As Single, ByRef b As Single) As Single
        If A > b Then
            MAX = A
        Else
            MAX = b
        End If
    End Function
    ''' <summary>
    ''' On a tie the second argument is returned.
    ''' </summary>
    Public Function MIN(ByRef A As Single, ByRef b As Single) As Single
        If A < b Then
            MIN = A
        Else
            MIN = b
        End If
    End Function

    ''' <summary>
    ''' ConcreteData rows are offset by design code: ConcNo = 2 reads row 10 under BS5950 and row 3
    ''' otherwise, so ConcNo + 8 must stay within the 0–20 range sized in Main. Only the fields used
    ''' by each code are copied; the rest keep their previous values.
    ''' </summary>
    Sub SetConcPro()
        If curProject.icode = design_code.BS5950 Then
            Slab.class_Renamed = ConcreteData(ConcNo + 8).class_Renamed
            Slab.fcu = ConcreteData(ConcNo + 8).fcu
        Else
            Slab.class_Renamed = ConcreteData(ConcNo + 1).class_Renamed
            Slab.fck = ConcreteData(ConcNo + 1).fck
            Slab.fctk05 = ConcreteData(ConcNo + 1).fctk05
            Slab.fctk95 = ConcreteData(ConcNo + 1).fctk95
        End If
    End Sub
    Public Sub SetBoxVal()
    End Sub

    ''' <summary>
    ''' Clears previous calculated results, then works out the minimum mesh area from the larger of
    ''' two geometric limits and, for Fire.Meth = 2, the fire-based trial; otherwise it may also
    ''' size the bar.
    ''' </summary>
    Public Sub MinimumMesh(ByRef FAIL As Boolean, ByRef ErrMsg As String)
        Mesh.CalculatedMesh = ""
        Bar.CalculatedBar = ""
        Mesh.limitCover = 0
        Dim MinMesh As Single, fdat As Single, Ldat As Single
        ' Ldat is twice the concrete depth above the deck when either NUMALL or NUMALR is nonzero,
        ' for example Slab.h = 130 and Deck.h = 60 give 140.
        If NUMALL = 0 And NUMALR = 0 Then
            Ldat = 0
        Else
            Ldat = 200 * (Slab.h - Deck.h) / 100
        End If
        ' Single spans use the depth above the deck (70 in the example above); other spans use
        ' 0.1% of Slab.AcGross.
        If SpanType = spanType_index.stSINGLE Then
            fdat = 100 * (Slab.h - Deck.h) / 100
        Else
            fdat = 0.1 * Slab.AcGross / 100
        End If
        ' FAIL is only written when the user asked for a calculation; with neither flag set it
        ' returns unchanged.
        If Fire.Meth = 2 Then
            Dim Mesh_min As Single = 0.0F
            Dim FAIL_BySimple As Boolean = False

            If UserselectedCalulateMinMesh Then
                Mesh_min = MinMeshUsingSimpleMethod(FAIL)
                FAIL_BySimple = FAIL
                ' Example: Ldat 140, fdat 70 and a fire trial returning 193 give 193, which
                ' SelectMesh turns into A193.
                MinMesh = Math.Max(Math.Max(Ldat, fdat), Mesh_min)

                Mesh.type = SelectMesh(MinMesh)
                Mesh.CalculatedMesh = Mesh.type

            End If
        Else
            ' In this branch FAIL reflects only the bar check, since the mesh selection does not
            ' set it.
            If UserselectedCalulateMinMesh Then
                MinMesh = MAX(Ldat, fdat)
                Mesh.type = SelectMesh(MinMesh)
                Mesh.CalculatedMesh = Mesh.type
            End If


            Dim FAIL_BySimpleMethod_Bar As Boolean = False
            If UserselectedCalulateMinBar Then
                Call MinimumBar(FAIL)
                FAIL_BySimpleMethod_Bar = FAIL

                ' For a 30-minute period the bar that MinimumBar chose is discarded and reported
                ' as none.
                If Fire.prd = 30 Then
                    Bar.CalculatedBar = ""
                    Bar.A = 0
                    Bar.dia = 0
                End If
            End If

        End If


    End Sub
    ''' <summary>
    ''' The area returned by MinBarfromFire is not passed on; callers read the chosen bar from
    ''' Bar.dia, Bar.A and Bar.Apm.
    ''' </summary>
    Public Sub MinimumBar(ByRef FAIL As Boolean)
        Dim barA As Single, f_minbar As Boolean
        f_minbar = False
        barA = MinBarfromFire(f_minbar)
        FAIL = f_minbar
    End Sub
    ''' <summary>
    ''' Each passing test overwrites the previous one, so the smallest mesh whose area is at least
    ''' MinMesh wins: MinMesh = 200 passes 786 down to 252 but not 193, giving A252. Above 786 the
    ''' message text is kept and Mesh.A is not changed.
    ''' </summary>
    Public Function SelectMesh(ByVal MinMesh As Single) As String
        Dim mmesh(6) As Single

        mmesh(1) = 786
        mmesh(2) = 504
        mmesh(3) = 393
        mmesh(4) = 252
        mmesh(5) = 193
        mmesh(6) = 142
        Mesh.type = "Not possible to provide adequate mesh reinforcement"
        If MinMesh <= mmesh(1) Then
            Mesh.type = "2xA393"
            Mesh.A = mmesh(1)
        End If
        If MinMesh <= mmesh(2) Then
            Mesh.type = "2xA252"
            Mesh.A = mmesh(2)
        End If
        If MinMesh <= mmesh(3) Then
            Mesh.type = "A393"
            Mesh.A = mmesh(3)
        End If
        If MinMesh <= mmesh(4) Then
            Mesh.type = "A252"
            Mesh.A = mmesh(4)
        End If
        If MinMesh <= mmesh(5) Then
            Mesh.type = "A193"
            Mesh.A = mmesh(5)
        End If
        If MinMesh <= mmesh(6) Then
            Mesh.type = "A142"
            Mesh.A = mmesh(6)
        End If
        ' The return value is captured before getMeshdia, which may still rewrite Mesh.type and
        ' double Mesh.A when Mesh.layer is not 1.
        SelectMesh = Mesh.type
        Call getMeshdia()
    End Function

    ''' <summary>
    ''' Steps to the next larger mesh by exact comparison on the area, for example 252 gives A393
    ''' with 393. Any other area, including 786, leaves Mesh unchanged and returns the current type.
    ''' The two-layer results use the "2 layers of" wording, which no case in getMeshdia or
    ''' chkCoverSMD matches.
    ''' </summary>
    Public Function NextMesh(ByVal MeshA As Single) As String
        Dim mmesh(6) As Single

        mmesh(1) = 786
        mmesh(2) = 504
        mmesh(3) = 393
        mmesh(4) = 252
        mmesh(5) = 193
        mmesh(6) = 142
        If MeshA = mmesh(2) Then
            Mesh.type = "2 layers of A393"
            Mesh.A = mmesh(1)
        End If
        If MeshA = mmesh(3) Then
            Mesh.type = "2 layers of A252"
            Mesh.A = mmesh(2)
        End If
        If MeshA = mmesh(4) Then
            Mesh.type = "A393"
            Mesh.A = mmesh(3)
        End If
        If MeshA = mmesh(5) Then
            Mesh.type = "A252"
            Mesh.A = mmesh(4)
        End If
        If MeshA = mmesh(6) Then
            Mesh.type = "A193"
            Mesh.A = mmesh(5)
        End If
        NextMesh = Mesh.type
    End Function


    ''' <summary>
    ''' Tries meshes from smallest to largest and returns the area of the first one passing both the
    ''' fire and cover checks; if none passes, the largest (786) is returned with FAIL set.
    ''' </summary>
    Public Function MinMeshUsingSimpleMethod(ByRef FAIL As Boolean) As Single
        Dim meshlist(7) As String, i As Short
        Dim yt, ym, mt As Single
        Dim FAIL_Mesh As Boolean


        meshlist(0) = "A142"
        meshlist(1) = "A193"
        meshlist(2) = "A252"
        meshlist(3) = "A393"
        meshlist(4) = "2xA142"
        meshlist(5) = "2xA193"
        meshlist(6) = "2xA252"
        meshlist(7) = "2xA393"
        For i = 0 To 7
            Mesh.type = Trim(meshlist(i))
            ' Four-character names take the three digits after "A" ("A142" gives 142); "2x" names
            ' take the digits after "2xA" and double them ("2xA252" gives 504).
            If Len(Mesh.type) <= 4 Then
                Mesh.A = Val(Mid(Mesh.type, 2, 3))
            Else
                Mesh.A = Val(Mid(Mesh.type, 4, 3)) * 2
            End If
            ' With Mesh.layer other than 1, single-layer entries are rewritten here to their
            ' doubled form, so the trial area doubles as well.
            Call getMeshdia()

            Call chkFire(FAIL, FIL1, FIL2, ym, yt, New EC_slab_member_check.EC_slab_PIM.pim_results_type)

            ' A value above 1 in ufs.Fire counts as failure, exactly 1 passes; it is then zeroed
            ' so the next trial does not see this result.
            If ufs.Fire > 1 Then
                FAIL = True
            Else
                FAIL = False
            End If
            ufs.Fire = 0
            ' A mesh that passes the fire check still fails if its cover is below the limit for
            ' that type.
            Call chkCoverSMD(FAIL_Mesh)
            If FAIL_Mesh Then FAIL = True '' added for mesh cover check
            If FAIL = False Then Exit For
        Next
        mt = Mesh.A
        MinMeshUsingSimpleMethod = mt
    End Function

    Function ConcreteAtSupport() As Single
        Dim retval As Single
        retval = 1
        ConcreteAtSupport = retval
    End Function

    ''' <summary>
    ''' Runs one fire check on the current slab, mesh and bar state and reports the outcome only
    ''' through FAIL.
    ''' </summary>
    Public Function FireResistanceFEMethod(ByRef FAIL As Boolean) As Boolean
        Dim Dum As Single, Dum2 As Single
        Call chkFire(FAIL, FIL1, FIL2, Dum, Dum2, New EC_slab_member_check.EC_slab_PIM.pim_results_type)

        If ufs.Fire > 1 Then
            FAIL = True
        Else
            FAIL = False
        End If
        ufs.Fire = 0
    End Function

    ''' <summary>
    ''' Tries bar diameters in rising order and keeps the first one for which the fire check passes;
    ''' if none passes, 32 is left in Bar.dia and FAIL stays True.
    ''' </summary>
    Public Function MinBarfromFire(ByRef FAIL As Boolean) As Single
        Dim i As Short, j As Single
        Dim yt, ym As Single
        Dim bdia() As Short
        Dim indexaa As Integer
        Dim steel_fibres As Boolean = False

        If Slab.reinfType = reinforcement_type.rtFibre Then steel_fibres = True

        indexaa = -1

        ' Fibre-reinforced slabs may start at diameter 0, meaning no bar; other slabs start at 6.
        If steel_fibres = True Then indexaa = 0 Else indexaa = 1

        ReDim bdia((8))
        bdia(0) = 0
        bdia(1) = 6
        bdia(2) = 8
        bdia(3) = 10
        bdia(4) = 12
        bdia(5) = 16
        bdia(6) = 20
        bdia(7) = 25
        bdia(8) = 32

        For i = indexaa To bdia.Length - 1

            Bar.dia = bdia(i)
            Call chkFire(FAIL, FIL1, FIL2, ym, yt, New EC_slab_member_check.EC_slab_PIM.pim_results_type)

            If ufs.Fire > 1 Then
                FAIL = True
            Else
                FAIL = False
            End If
            ufs.Fire = 0
            If FAIL = False Then Exit For
        Next
        ' Example: diameter 10 gives an area of about 78.54; with Deck.st = 300 the value per 1000
        ' of width is about 261.8. Deck.st must be nonzero.
        j = (3.1415926 * Bar.dia ^ 2) / 4
        Bar.A = j
        j = Bar.A * 1000 / Deck.st
        Bar.Apm = j
        MinBarfromFire = j
        Bar.CalculatedBar = CStr(Bar.dia)
    End Function
    ''' <summary>
    ''' Takes the largest moment-to-length ratio over all elements, for example moments 12 and 30 on
    ''' lengths 3 and 5 give 4 and 6, so 6.
    ''' </summary>
    Public Sub MinimumTransverseBar(ByVal slab_res As EC_slab_member_check.EC_slab_PIM.pim_results_type, ByRef AddBarReinf As Single)
        Dim av As Double
        av = 0
        For i As Integer = 0 To slab_res.element_load_moment.Count - 1
            av = Math.Max(av, CDbl(slab_res.element_load_moment(i) / slab_res.element_length(i)))
        Next
        ' Only above 5 is AddBarReinf set, to 20% of the deck and bar areas together; otherwise
        ' the caller's value is left as it was.
        If av > 5 Then
            AddBarReinf = 0.2 * (Deck.Ap + Bar.Apm)
        End If
    End Sub
    ''' <summary>
    ''' Values depend on stud diameter and Slab.fcu; diameters other than 19 or 16 give 0.
    ''' </summary>
    Public Sub Table5(ByRef Qk As Single)

        Qk = 0
        If Stud.dia = 19 Then
            If Slab.fcu = 25 Then
                Qk = 95
            ElseIf Slab.fcu = 30 Then
                Qk = 100
            ElseIf Slab.fcu = 35 Then
                Qk = 104
            Else
                Qk = 109
            End If
        ElseIf Stud.dia = 16 Then
            If Slab.fcu = 25 Then
                Qk = 70
            ElseIf Slab.fcu = 30 Then
                Qk = 74
            ElseIf Slab.fcu = 35 Then
                Qk = 78
            Else
                Qk = 82
            End If
        End If
    End Sub
    ''' <summary>
    ''' Converts bar area and mesh area to weights by steel density 7850 and 9.81/1000, then adds
    ''' them into lLoad.reinft. Example: a 10 bar at Deck.st = 300 gives about 0.0232, A142 mesh
    ''' gives about 0.0252, total about 0.0483.
    ''' </summary>
    Sub getReinfMass(ByRef Load_reinft As Double)
        Dim MesDepth As Single
        Dim p, x As Single
        x = 3.1415926 * (Bar.dia / 2) ^ 2
        x = x / 1000000                                     'mm^2->m^2
        x = x * 7850                                            'kg/m^3->m^2
        MesDepth = 1000 / Deck.st
        x = x * MesDepth
        x = x * 9.81 / 1000
        ' The 1.15 factor is applied to both bar and mesh weights.
        x = 1.15 * x
        Bar.wt = x
        p = Mesh.A / 1000000                                 'mm^2-m^2
        p = p * 7850                                        'kg/m^3->m^2
        p = p * 9.81 / 1000
        ' The mesh weight is doubled as well as factored, unlike the bar weight.
        p = p * 2 * 1.15


        Mesh.wt = p
        Load_reinft = CDbl(Bar.wt) + CDbl(Mesh.wt)
        lLoad.reinft = Load_reinft
    End Sub
    ''' <summary>
    ''' Zeroes every output field and flag so values from an earlier run cannot appear in a new one;
    ''' any new output field needs resetting here too.
    ''' </summary>
    Sub outputReset()
        ufs.aa = 0
        ufs.bb = 0
        ufs.cc = 0
        ufs.dd = 0
        ufs.ee = 0
        Deck.Leff = 0
        lLoad.dld = 0
        lLoad.dlcW = 0
        CS.def = 0
        CS.def1 = 0
        CS.Vr = 0
        CS.Va = 0
        CS.Pw = 0
        CS.Map = 0
        CS.MrP = 0
        ufs.aaP = 0
        CS.Man = 0
        CS.MrN = 0
        CS.VaW = 0
        CS.ManW = 0
        ufs.aaN = 0
        lLoad.dlcD = 0
        ufs.ff = 0
        ufs.gg = 0
        ufs.hh = 0
        ufs.pp = 0
        ufs.ii = 0
        ufs.jj = 0
        ufs.kk = 0
        ufs.ll = 0
        ufs.mm = 0
        Slab.Leff = 0
        NS.Lv = 0
        NS.Vas = 0
        Deck.dd = 0
        NS.V_deck = 0
        NS.V_bar = 0
        NS.V_stud = 0
        NS.VS = 0
        NS.Va = 0
        NS.Vr = 0
        Punch.shearA = 0
        Punch.punchVMax = 0
        Punch.punchVdes = 0
        NS.Map = 0
        Deck.dc = 0
        Deck.Fdeck = 0
        Deck.Fbar = 0
        Deck.ds_M = 0
        Deck.z = 0
        Deck.Fcon = 0
        NS.MrP = 0
        Slab.Ixu = 0
        Slab.Ixc = 0
        NS.def = 0
        NS.defA = 0
        Fire.Leff = 0
        Fire.SLW = 0
        Fire.FIL2 = 0
        Fire.Ma = 0
        Fire.MposMax = 0
        Fire.Msag = 0
        Fire.Mhog = 0
        Fire.Mr = 0
        Out_fibre = False
        Deck.Ix_dyn = 0
        NS.defD = 0
        Punch.failLoad = ""
        Punch.ds = 0
        Punch.W_total = 0
        Punch.loadType = 0
        CS.pdist = 0
        Mesh.limitCover = 0
        Mesh.CalculatedMesh = ""
        Bar.CalculatedBar = ""

        Slab.Ix_mean = 0
        Slab.Vcd = 0
        lLoad.reinft = 0
        lLoad.ssd = 0
        Fire.FIL1 = 0
        Fire.ilo = 0
        Fire.ilp = 0
        Punch.VS = 0
        Deck.clearSpan = 0
        Deck.db = 0
        Deck.ds_V = 0
        Deck.Ix_Long = 0
        Deck.Ix_mean = 0
        Slab.clearSpan = 0
        Fire.clearSpan = 0
        Fire.upLift = 0
        Stud.pa1 = 0
        Stud.pa2 = 0
        Stud.pa = 0
        lLoad.dlc = 0
        ufs.Fire = 0
        Out_fibre = False
        OutputBendingDeflectionTable = False

        NS.udlT = 0
        NS.M_bar = 0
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
        NS.pv_Renamed = 0
        NS.Man = 0
        NS.Av = 0
        NS.MposMax = 0
        NS.DiposMax = 0
        NS.DAposMax = 0
        NS.DDposMax = 0

        CS.udlT = 0
        CS.Vrv = 0
        CS.Vrb = 0
        CS.defP = 0
        CS.Vpr = 0
        CS.pv_Renamed = 0
        CS.pb = 0
        CS.MaPn = 0
        CS.RLM = 0
        CS.RLP = 0
        CS.VaM = 0
        CS.xmP = 0
        CS.RcUP = 0
        Deck.class_Renamed = 0
        Deck.bR = 0
        Deck.rho = 0
        lLoad.dlcp = 0
        lLoad.cdLnPcrit = 0
        lLoad.cdLPcrit = 0
        lLoad.dlc_SuperPonding = 0
        Fire.FibreSpan = 0
        FibreMaxSupMom = 0
        Max_mom = 0
        Fire.UF2 = 0
        FibreMaxSpanLoc = 0
        FibreMaxSpanMom = 0
        Min_mom = 0
        Fire.UF1 = 0
        CS.def1 = 0
        FibreForceinSteelDeck = 0
        FibreAppliedShear = 0
        FibreShearBondCapacity = 0
        FibreBondUnityFactor = 0
    End Sub

    ''' <summary>
    ''' Fails when Mesh.cover is below the minimum for the mesh type, with equal cover passing, for
    ''' example A393 with cover 18 fails against 20. Types not listed, such as "2xA98" or the
    ''' message text, leave Fail False and limitCover and CalculatedMesh untouched.
    ''' </summary>
    Public Sub chkCoverSMD(ByRef Fail As Boolean)
        Fail = False
        Select Case Mesh.type
            Case "A142"
                If Mesh.cover < 15 Then
                    Fail = True
                Else
                    Fail = False
                End If
                Mesh.limitCover = 15
                Mesh.CalculatedMesh = "A142"

            Case "A193"
                If Mesh.cover < 15 Then
                    Fail = True
                Else
                    Fail = False
                End If
                Mesh.limitCover = 15
                Mesh.CalculatedMesh = "A193"


            Case "A252"
                If Mesh.cover < 16 Then
                    Fail = True
                Else
                    Fail = False
                End If
                Mesh.limitCover = 16
                Mesh.CalculatedMesh = "A252"

            Case "A393"
                If Mesh.cover < 20 Then
                    Fail = True
                Else
                    Fail = False
                End If
                Mesh.limitCover = 20
                Mesh.CalculatedMesh = "A393"

            Case "2xA142"
                If Mesh.cover < 18 Then
                    Fail = True
                Else
                    Fail = False
                End If
                Mesh.limitCover = 18
                Mesh.CalculatedMesh = "2xA142"

            Case "2xA193"
                If Mesh.cover < 21 Then
                    Fail = True
                Else
                    Fail = False
                End If
                Mesh.limitCover = 21
                Mesh.CalculatedMesh = "2xA193"

            Case "2xA252"
                If Mesh.cover < 24 Then
                    Fail = True
                Else
                    Fail = False
                End If
                Mesh.limitCover = 24
                Mesh.CalculatedMesh = "2xA252"

            Case "2xA393"
                If Mesh.cover < 30 Then
                    Fail = True
                Else
                    Fail = False
                End If
                Mesh.limitCover = 30
                Mesh.CalculatedMesh = "2xA393"

        End Select
        ' msgDisplay always mirrors the outcome of this check.
        If Fail = True Then
            Mesh.msgDisplay = True
        Else
            Mesh.msgDisplay = False
        End If
    End Sub

End Module
