' Computes fire-case moment capacities of a composite deck slab, and runs a fibre-beam analysis of
' the slab in fire over one span or two. Fire225, Fire210 and FireShallow get temperatures from
' curve fits or from the FireDataArray table, turn them into reduced bar, mesh, deck and concrete
' strengths through Barstrength and Concstrength, and sum force times lever arm into sagging and
' hogging moments returned ByRef. ABF builds load moments on 49 segments and iterates the central
' support reaction until the support deflection closes, or hands off to ssdesign. It calls
' find_rots and Support_moment to map moments to curvatures through the Phi/Mom_Res/eav curve. All
' of these share module-level state (segS, nseg, rw_pos, P_cen, FindPhi, the failure flags and the
' Fire arrays), so ABF has to set segS, nseg and rw_pos(1) before those helpers run.
Option Strict Off
Option Explicit On
Public Module modFIRE

    'Purpose: Computes the sagging and hogging fire moment capacities of the slab
    '         from the design curves of the bar and mesh temperatures.

    Public Sub Fire225(ByRef fc As Single, ByRef slabdepth As Single, ByRef barpy As Single, ByRef meshpy As Single, ByRef conc_type As Single, ByRef fr As Single, ByRef mesh_area As Single, ByRef dia_sag As Single, ByRef axis As Single, ByRef cover As Single, ByRef mfisag As Single, ByRef mfihog As Single)
        ' Fits a curve in axis to get a value that Barstrength treats as a temperature, and takes
        ' the reduced bar force times its lever arm as the sagging moment. It then steps a depth
        ' nsag until a fitted concrete force reaches the mesh force, and takes that force's moment
        ' as the hogging result. Both results are divided by Deck.st/1000, so the module-level
        ' Deck must be set before the call.
        Dim tpb As Single
        Dim msag As Single
        Dim nsag As Single
        Dim d1 As Single
        Dim d2 As Single
        Dim Fac As Single
        Dim slabd As Single
        Dim mcb As Single
        Dim Ncb As Single
        Dim ncbc As Single
        Dim Nsbs As Single
        Dim Noteq As Single

        mfisag = 0
        mfihog = 0

        ' conc_type 0 selects the 2400 curves and any other value selects the 1900 curves; in this
        ' first block the 1900 curves are the 2400 fits scaled by 0.9.
        If conc_type = 0 Then
            tpb = 2400
        Else
            tpb = 1900
        End If

        'determine Design curve
        If fr = "60" And tpb = 2400 Then
            ' fr is a Single compared with string literals; with Option Strict Off the comparison
            ' is numeric, so only fr of exactly 60, 90 or 120 matches. Any other fr leaves mcb at
            ' 0, which Barstrength raises to 100.01 and maps to a factor of 1.
            mcb = 0.0000035314 * axis ^ 4 - 0.0020679 * axis ^ 3 + 0.4444 * axis ^ 2 - 42.213 * axis + 1619.4
        ElseIf fr = "60" And tpb = 1900 Then
            mcb = 0.9 * (0.0000035314 * axis ^ 4 - 0.0020679 * axis ^ 3 + 0.4444 * axis ^ 2 - 42.213 * axis + 1619.4)
        ElseIf fr = "90" And tpb = 2400 Then
            mcb = 0.0000040307 * axis ^ 4 - 0.0021501 * axis ^ 3 + 0.42087 * axis ^ 2 - 38.397 * axis + 1690.6
        ElseIf fr = "90" And tpb = 1900 Then
            mcb = 0.9 * (0.0000040307 * axis ^ 4 - 0.0021501 * axis ^ 3 + 0.42087 * axis ^ 2 - 38.397 * axis + 1690.6)
        ElseIf fr = "120" And tpb = 2400 Then
            mcb = 0.0000027279 * axis ^ 4 - 0.0015102 * axis ^ 3 + 0.3056 * axis ^ 2 - 29.686 * axis + 1603.8
        ElseIf fr = "120" And tpb = 1900 Then
            mcb = 0.9 * (0.0000027279 * axis ^ 4 - 0.0015102 * axis ^ 3 + 0.3056 * axis ^ 2 - 29.686 * axis + 1603.8)
        Else
            mcb = 0
        End If
        'Find fac & TPB
        Call Barstrength(Fac, mcb)
        ' Bar area dia_sag²·π/4 times barpy times the temperature factor gives the bar force; for
        ' example dia_sag 12 gives an area of 113.1 before scaling.
        Ncb = dia_sag ^ 2 * 3.1415926 / 4 * barpy * Fac
        ' slabd is the depth of a block that balances Ncb, Ncb/(barpy·fc); half of it is taken off
        ' the lever arm on the next line.
        slabd = Ncb / barpy / fc
        ' Lever arm is slabdepth − axis − slabd/2; dividing by 1e6 and by Deck.st/1000 turns force
        ' times lever arm into a moment per Deck.st width.
        mfisag = Ncb * (slabdepth - axis - 0.5 * slabd) / 1000000 / (Deck.st / 1000)
        ' Nsbs is the mesh force over a Deck.st width, the target the search loop below has to
        ' reach.
        Nsbs = mesh_area * Deck.st / 1000 * meshpy / 1000
        ' d1 treats mesh_area/5 as the area of one bar and subtracts that bar's radius,
        ' sqrt(A·4/π)/2; for mesh_area 142 that is 28.4 mm², a diameter of about 6.0 and a radius
        ' of about 3.0.
        d1 = slabdepth - cover - Math.Sqrt(mesh_area / 5 * 4 / 3.1415926) / 2

        ' nsag starts at 0 and grows by Noteq = 0.1 per pass, so the cap at a quarter of d1 bounds
        ' the loop; with d1 = 100 the loop stops after about 250 steps even if the force never
        ' reaches Nsbs.
        nsag = 0
        Noteq = 0.1
        Do While True
            If fr = "60" And tpb = 2400 Then
                ' ncbc is fc times a quartic fit in nsag, and msag is that force times (d1 minus a
                ' second fit), so the lever arm shrinks as nsag grows.
                ncbc = fc * (0.000000008624 * nsag ^ 4 - 0.000004758 * nsag ^ 3 + 0.001182 * nsag ^ 2 - 0.02815 * nsag + 0.2958)
                msag = ncbc * (d1 - (0.0000000629 * nsag ^ 4 - 0.00002668 * nsag ^ 3 + 0.003229 * nsag ^ 2 + 0.5485 * nsag))
            ElseIf fr = "60" And tpb = 1900 Then
                ncbc = fc * (0.00000001327 * nsag ^ 4 - 0.000006865 * nsag ^ 3 + 0.001483 * nsag ^ 2 - 0.01184 * nsag + 0.3354)
                msag = ncbc * (d1 - (0.00000007367 * nsag ^ 4 - 0.00003049 * nsag ^ 3 + 0.003825 * nsag ^ 2 + 0.4675 * nsag))
            ElseIf fr = "90" And tpb = 2400 Then
                ncbc = fc * (0.00000000371 * nsag ^ 4 - 0.000001849 * nsag ^ 3 + 0.0006219 * nsag ^ 2 - 0.01335 * nsag + 0.1445)
                msag = ncbc * (d1 - (0.0000000532 * nsag ^ 4 - 0.0000229 * nsag ^ 3 + 0.002973 * nsag ^ 2 + 0.5523 * nsag))
            ElseIf fr = "90" And tpb = 1900 Then
                ncbc = fc * (0.00000000677 * nsag ^ 4 - 0.000003487 * nsag ^ 3 + 0.000916 * nsag ^ 2 + 0.00449 * nsag + 0.1034)
                msag = ncbc * (d1 - (0.00000004184 * nsag ^ 4 - 0.00001842 * nsag ^ 3 + 0.00255 * nsag ^ 2 + 0.5031 * nsag))
            ElseIf fr = "120" And tpb = 2400 Then
                ncbc = fc * (0.000000002836 * nsag ^ 4 - 0.0000008951 * nsag ^ 3 + 0.0003383 * nsag ^ 2 - 0.004006 * nsag + 0.03604)
                msag = ncbc * (d1 - (0.00000003926 * nsag ^ 4 - 0.00001651 * nsag ^ 3 + 0.002274 * nsag ^ 2 + 0.5666 * nsag))
            ElseIf fr = "120" And tpb = 1900 Then
                ncbc = fc * (0.000000006855 * nsag ^ 4 - 0.000003059 * nsag ^ 3 + 0.0007451 * nsag ^ 2 + 0.007507 * nsag + 0.0379)
                msag = ncbc * (d1 - (0.00000003831 * nsag ^ 4 - 0.00001603 * nsag ^ 3 + 0.002176 * nsag ^ 2 + 0.5158 * nsag))
            Else
                ncbc = 0
            End If
            ' The exit test comes after msag is computed, so msag belongs to the nsag at which the
            ' loop stops.
            If ncbc >= Nsbs Or nsag > 0.25 * d1 Then Exit Do
            nsag = nsag + Noteq
        Loop

        ' The hogging moment is scaled per Deck.st width in the same way as mfisag, but divided by
        ' 1000 rather than 1e6.
        mfihog = msag / (Deck.st / 1000) / 1000

        d2 = (16 * (mfisag + mfihog / 2) + Math.Sqrt(256 * (mfisag + mfihog / 2) ^ 2 - 64 * mfihog ^ 2)) / 32
    End Sub

    ''' <summary>
    ''' Follows the same sequence as Fire225 (curve value to Barstrength, bar force and lever arm
    ''' for sagging, stepped nsag search against the mesh force for hogging) with different fitted
    ''' curves. Every mcb fit subtracts 40 inside the polynomial, so in the 1900 case the 0.9 factor
    ''' applies to that offset too.
    ''' </summary>
    Public Sub Fire210(ByRef fc As Single, ByRef slabdepth As Single, ByRef barpy As Single, ByRef meshpy As Single, ByRef conc_type As Single, ByRef fr As Single, ByRef mesh_area As Single, ByRef dia_sag As Single, ByRef axis As Single, ByRef cover As Single, ByRef mfisag As Single, ByRef mfihog As Single)
        Dim tpb As Single
        Dim msag As Single
        Dim nsag As Single
        Dim d1 As Single
        Dim d2 As Single
        Dim Fac As Single
        Dim slabd As Single
        Dim mcb As Single
        Dim Ncb As Single
        Dim ncbc As Single
        Dim Nsbs As Single
        Dim Noteq As Single
        Dim fayT As Single
        Dim ncbT As Single

        mfisag = 0
        mfihog = 0
        If conc_type = 0 Then
            tpb = 2400
        Else
            tpb = 1900
        End If

        'determine Design curve
        If fr = "60" And tpb = 2400 Then
            mcb = 0.0000025131 * axis ^ 4 - 0.0011003 * axis ^ 3 + 0.1875 * axis ^ 2 - 17.646 * axis + 987.89 - 40
        ElseIf fr = "60" And tpb = 1900 Then
            mcb = 0.9 * (0.0000025131 * axis ^ 4 - 0.0011003 * axis ^ 3 + 0.1875 * axis ^ 2 - 17.646 * axis + 987.89 - 40)
        ElseIf fr = "90" And tpb = 2400 Then
            mcb = 0.000000087994 * axis ^ 4 - 0.0001572 * axis ^ 3 + 0.051993 * axis ^ 2 - 9.4782 * axis + 1036.8 - 40
        ElseIf fr = "90" And tpb = 1900 Then
            mcb = 0.9 * (0.000000087994 * axis ^ 4 - 0.0001572 * axis ^ 3 + 0.051993 * axis ^ 2 - 9.4782 * axis + 1036.8 - 40)
        ElseIf fr = "120" And tpb = 2400 Then
            mcb = -0.00000080937 * axis ^ 4 + 0.00021217 * axis ^ 3 - 0.0084447 * axis ^ 2 - 4.9294 * axis + 1059.2 - 40
        ElseIf fr = "120" And tpb = 1900 Then
            mcb = 0.9 * (-0.00000080937 * axis ^ 4 + 0.00021217 * axis ^ 3 - 0.0084447 * axis ^ 2 - 4.9294 * axis + 1059.2 - 40)
        Else
            mcb = 0
        End If

        'Find fac & TPB
        Call Barstrength(Fac, mcb)
        ' Bar force from area, barpy and the reduced factor, as in Fire225.
        Ncb = dia_sag ^ 2 * 3.1415926 / 4 * barpy * Fac

        slabd = Ncb / barpy / fc
        mfisag = Ncb * (slabdepth - axis - 0.5 * slabd) / 1000000 / (Deck.st / 1000)
        Nsbs = mesh_area * Deck.st / 1000 * meshpy / 1000
        ' Mesh depth uses the same single-bar radius rule as Fire225.
        d1 = slabdepth - cover - Math.Sqrt(mesh_area / 5 * 4 / 3.1415926) / 2
        nsag = 0
        Noteq = 0.1
        ncbT = 0
        fayT = 0
        Do While True
            If fr = "60" And tpb = 2400 Then
                ' These fits are cubic for fr 60 and quartic for fr 90 and 120, and the 120
                ' lever-arm fits drop the quartic term.
                ncbc = fc * (-0.0000005823 * nsag ^ 3 + 0.0005497 * nsag ^ 2 - 0.001646 * nsag + 0.04766)
                msag = ncbc * (d1 - (-0.000004253 * nsag ^ 3 + 0.001059 * nsag ^ 2 + 0.5932 * nsag))
            ElseIf fr = "60" And tpb = 1900 Then
                ncbc = fc * (-0.0000004712 * nsag ^ 3 + 0.0005053 * nsag ^ 2 + 0.003784 * nsag + 0.04485)
                msag = ncbc * (d1 - (-0.000004939 * nsag ^ 3 + 0.001357 * nsag ^ 2 + 0.5551 * nsag))
            ElseIf fr = "90" And tpb = 2400 Then
                ncbc = fc * (-0.000000006339 * nsag ^ 4 + 0.00000245 * nsag ^ 3 + 0.00007523 * nsag ^ 2 + 0.002827 * nsag - 0.001642)
                msag = ncbc * (d1 - (0.00000009901 * nsag ^ 4 - 0.00004148 * nsag ^ 3 + 0.005151 * nsag ^ 2 + 0.4875 * nsag))
            ElseIf fr = "90" And tpb = 1900 Then
                ncbc = fc * (-0.000000005682 * nsag ^ 4 + 0.000002202 * nsag ^ 3 + 0.00008795 * nsag ^ 2 + 0.006886 * nsag - 0.02011)
                msag = ncbc * (d1 - (0.0000000515 * nsag ^ 4 - 0.00002426 * nsag ^ 3 + 0.003499 * nsag ^ 2 + 0.5051 * nsag))
            ElseIf fr = "120" And tpb = 2400 Then
                ncbc = fc * (-0.000000004582 * nsag ^ 4 + 0.00000232 * nsag ^ 3 - 0.00006157 * nsag ^ 2 + 0.004439 * nsag - 0.01371)
                msag = ncbc * (d1 - (-0.00001075 * nsag ^ 3 + 0.003078 * nsag ^ 2 + 0.5038 * nsag))
            ElseIf fr = "120" And tpb = 1900 Then
                ncbc = fc * (-0.000000002906 * nsag ^ 4 + 0.000001569 * nsag ^ 3 + 0.00003204 * nsag ^ 2 + 0.004296 * nsag - 0.002302)
                msag = ncbc * (d1 - (-0.000008328 * nsag ^ 3 + 0.002472 * nsag ^ 2 + 0.5113 * nsag))
            Else
                ncbc = 0
            End If
            ' Stops once the fitted force reaches Nsbs or nsag passes a quarter of d1, whichever
            ' happens first.
            If ncbc >= Nsbs Or nsag > 0.25 * d1 Then Exit Do
            nsag = nsag + Noteq
        Loop

        mfihog = msag / (Deck.st / 1000) / 1000
        d2 = (16 * (mfisag + mfihog / 2) + Math.Sqrt(256 * (mfisag + mfihog / 2) ^ 2 - 64 * mfihog ^ 2)) / 32
    End Sub


    ''' <summary>
    ''' Works from the deck profile dimensions to a sagging capacity and, unless design_option is 1,
    ''' a hogging capacity. Mesh tension Ttop comes from FireTemP and Barstrength at the mesh depth.
    ''' With design_option 3 a deck steel force scaled by DT is added; other options use a single
    ''' bar at barpos. Any FireTemP error exits with both results still zero. top is overwritten
    ''' ByRef.
    ''' </summary>
    Public Sub FireShallow(ByRef dd As String, ByRef Deckht As Single, ByRef trug As Single, ByRef bot As Single, ByRef ttx As Single, ByRef top As Single,
                           ByRef det As String, ByRef tdeck As Single, ByRef fr As Single, ByRef conc_type As Single, ByRef slabdepth As Single, ByRef mesh_area As Single, ByRef cover As Single, ByRef bardia As Single, ByRef barpos As Single, ByRef barpy As Single, ByRef meshpy As Single, ByRef fc As Single, ByRef deckpy As Single, ByRef prp As String, ByRef design_option As Single, ByRef mfisag As Single, ByRef mfihog As Single, ByRef xoverd_hog As Single, ByRef xoverd_sag As Single, ByRef onceFlag As Integer)

        'Calculates the sagging and hogging moments resulting from the fire moments

        'Assumptions:
        '    1.  Complete composite action exists between the deck and the concrete (basically this assumes you
        '        have adequate horizontal shear bond).  Normal conservative check applied within the package if
        '        not.
        '    2.  TN:L1 and concrete plastic distribution is use.
        '    3.  TN:L4 negative steel used to account for pond.

        Dim Balance As Single
        Dim Btm As Single
        Dim Alpha As Single
        Dim nSlices As Single
        Dim AcenPC As Single
        Dim dcovermain As Single
        Dim DepPen As Single
        Dim L4 As Single
        Dim DT As Single
        Dim YVar As Single
        Dim DesAst As Single
        Dim CosAlpha As Single
        Dim BendCurv As Single
        Dim Dmovea As Single
        Dim ycen As Single
        Dim Ttop As Single
        Dim y As Single, yp As Single
        Dim CSteel As Single
        Dim odepth As Single
        Dim slabd As Single
        Dim CScenPC As Single
        Dim DCen As Single
        Dim AcenTStl As Single
        Dim Astir As Single
        Dim Ydev As Single
        Dim Ycom As Single
        Dim Ciu As Single
        Dim Ccc As Single
        Dim fac1 As Single
        Dim fac2 As Single
        Dim fac As Single
        Dim SMr As Single
        Dim temp As Single
        Dim Loc_y_val As Single
        Dim loc_U As Single
        Dim mhoge As Single
        Dim CSNleft As Single
        Dim CSNright As Single
        Dim ctResist As Single
        Dim TP As Single
        Dim FyT As Single
        Dim Area As Single
        Dim DECP As Single
        Dim Loc1 As Single
        Dim Rbar As Single
        Dim BarLoc As Single
        Dim BarTemp As Integer
        Dim m0 As Single
        Dim Ncb As Single
        Dim Slice As Single
        Dim vf As Single

        mfisag = 0
        mfihog = 0

        ' top is derived from trug and ttx and written back to the caller, so its input value is
        ' ignored.
        top = trug - ttx

        '*************************************************************************************
        'Calculate the concrete component
        'Sag

        'Form the equivalent rectangular section
        y = (top - bot) / 2
        ' odepth is the hypotenuse of Deckht and y, the length of a sloping wall of the profile.
        odepth = Math.Sqrt(Deckht * Deckht + y * y)
        ' slabd is a length-weighted centroid of three plates: ttx at height Deckht − tdeck/2,
        ' odepth at Deckht/2 and bot at tdeck/2.
        slabd = (ttx * (Deckht - tdeck / 2) + odepth * Deckht / 2 + bot * tdeck / 2) / (ttx + odepth + bot)

        ' Because top = trug − ttx, yp works out to ttx/2; for example ttx = 100 gives yp = 50.
        yp = (trug - top) / 2
        ycen = bot / 2
        AcenPC = 0

        ' Only exact mesh_area values match. The five listed here give AcenPC, half of which is
        ' added to cover; for example 142 gives dcovermain = cover + 3.
        If mesh_area = 98 Then
            AcenPC = 5
        ElseIf mesh_area = 142 Then
            AcenPC = 6
        ElseIf mesh_area = 193 Then
            AcenPC = 7
        ElseIf mesh_area = 252 Then
            AcenPC = 8
        ElseIf mesh_area = 393 Then
            AcenPC = 10
        End If

        ' Areas 284, 386, 504 and 786 carry their own fixed offsets; an unlisted mesh_area leaves
        ' dcovermain equal to cover.
        If AcenPC <> 0 Then
            dcovermain = cover + AcenPC / 2
        ElseIf mesh_area = 284 Then
            dcovermain = cover + 9
        ElseIf mesh_area = 386 Then
            dcovermain = cover + 10.5
        ElseIf mesh_area = 504 Then
            dcovermain = cover + 12
        ElseIf mesh_area = 786 Then
            dcovermain = cover + 15
        Else
            dcovermain = cover
        End If


        ' Cross-sectional area of one bar of diameter bardia, used only in the single-bar branch.
        Astir = bardia ^ 2 * 3.1415926 / 4


        Dim bot1, top1 As Single

        ' When prp is "n", DepPen is the larger of CS.def and CS.defSuperPonding, capped at 30;
        ' for example 12 and 40 give 30. DepPen is then added to every lever arm below.
        If prp = "n" Then
            bot1 = MAX(CS.def, CS.defSuperPonding)
            top1 = 30
            DepPen = MIN(bot1, top1)
        Else
            DepPen = 0
        End If

        L4 = slabdepth + DepPen

        ' DT depends on det and fr. fr above 120 forces 0, and combinations not listed keep the
        ' Single default of 0. DT only scales the deck force in design_option 3, and the hogging
        ' part reuses it as a strip count.
        If det = "A" Then
            If fr = 60 Then DT = 0.13
            If fr = 90 Then DT = 0.08
            If fr = 120 Then DT = 0.035

        ElseIf det = "B" Then
            If fr = 60 Then DT = 0.12
            If fr = 90 Then DT = 0.07
            If fr = 120 Then DT = 0.035

        End If

        If fr > 120 Then DT = 0
        'insulated thickness DT

        DesAst = slabdepth - Deckht - dcovermain


        ' The mesh depth is copied into temp because FireTemP clamps its cover argument ByRef to
        ' between 10.01 and 99.99; passing DesAst directly would alter it.
        temp = DesAst
        Call FireTemP(TP, temp, 0, 0, 0, fr, conc_type)
        ' FireTemP sets lError_Code when the fire data table is missing or too short; leaving here
        ' returns mfisag and mfihog as 0.
        If lError_Code Then Exit Sub



        Call Barstrength(FyT, TP)
        'determine fy,reduced =fyt * cross sectional area of bar
        Area = meshpy * FyT * mesh_area
        ' CSNleft is the mesh force rate (meshpy × reduced factor × mesh_area) over width yp at
        ' the deepest mesh position.
        CSNleft = Area * yp

        ' For det "A" a single second temperature, Deckht further in, governs the remaining trug/2
        ' − yp of width. Ttop averages only that CSNright over trug/2.
        If det = "A" Then
            'fully shaded deck

            temp = DesAst + Deckht
            Call FireTemP(TP, temp, 0, 0, 0, fr, conc_type)
            If lError_Code Then Exit Sub

            Call Barstrength(FyT, TP)
            'determine fy,reduced =fyt * cross sectional area of bar
            Area = meshpy * FyT * mesh_area
            CSNright = Area * (trug / 2 - yp)

            Ttop = CSNright / (trug / 2)

        Else

            ' vf is the same slant length as odepth; it scales positions taken across the width
            ' onto the sloping wall.
            vf = (Deckht ^ 2 + y ^ 2) ^ 0.5

            'deckwall location
            nSlices = 25

            ' Other det values split the width y + ycen into 25 equal strips and take a mesh
            ' temperature for each one.
            DECP = 0

            For Slice = 0 To nSlices - 1

                ' temp is the strip centre across the width; for y = 20, ycen = 40 the first strip
                ' centre is 1.2 from Loc_y_val.
                temp = (Slice + 0.5) * (y + ycen) / nSlices + Loc_y_val
                Loc1 = temp * Deckht / vf
                ' The depth used for the temperature is kept within DesAst to DesAst + Deckht, so
                ' no strip reads a point shallower than the mesh.
                If Loc1 < DesAst Then Loc1 = DesAst
                If temp > Loc_y_val + y AndAlso Loc1 > Deckht + DesAst Then Loc1 = Deckht + DesAst
                Call FireTemP(TP, Loc1, 0, 0, 0, fr, conc_type)
                If lError_Code Then Exit Sub
                Call Barstrength(FyT, TP)
                Area = meshpy * FyT * mesh_area
                ' Each strip adds its force rate times its width (y + ycen)/25 to DECP.
                DECP = DECP + Area * (y + ycen) / nSlices
            Next Slice

            ' Ttop is the combined force of the yp part and all strips, averaged over the total
            ' width yp + ycen + y.
            Ttop = (CSNleft + DECP) / (yp + ycen + y)

        End If

        ' Design option 3 takes the deck steel as tension alongside the mesh; the other options
        ' use one reinforcing bar.
        If design_option = 3 Then

            ' fac1 is the plate length ttx + 2·odepth + bot times tdeck, per trug pitch, scaled to
            ' a 1000 width; in effect a deck steel area.
            fac1 = (ttx + 2 * odepth + bot) * 1000 / trug * tdeck
            ' CScenPC is the deck force reduced by DT; Ncb is then the concrete block depth needed
            ' to balance mesh plus deck force.
            CScenPC = fac1 * deckpy * DT
            'Ncb calculation for every step for concrete
            Ncb = (Ttop + CScenPC) / fc / 1000

            ' At most two passes run. mhoge is the force-weighted depth of the mesh and deck
            ' forces. When Ncb exceeds 0.9·xoverd_sag·mhoge, fac2 shrinks Ncb to that limit, and
            ' the next pass scales SMr and CScenPC by fac2. Example: mhoge 100 and xoverd_sag 0.4
            ' give a limit of 36, so Ncb 45 gives fac2 0.8 and Ncb 36.
            BarTemp = 1
            fac2 = 1
            For BarTemp = 1 To 2
                DCen = slabdepth + DepPen - Ncb / 2 - slabd
                'Distance of conc to bar
                Dmovea = dcovermain + DepPen - Ncb / 2
                SMr = Ttop * fac2
                CScenPC = CScenPC * fac2
                mhoge = (Ttop * (Dmovea + Ncb / 2) + CScenPC * (DCen + Ncb / 2)) / (Ttop + CScenPC)
                If Ncb > 0.9 * xoverd_sag * mhoge Then
                    fac2 = 0.9 * xoverd_sag * mhoge / Ncb
                    Ncb = Ncb * fac2
                Else
                    Exit For
                End If

            Next BarTemp

            ' Sagging moment is the sum of each force times its own lever arm, divided by 1e6.
            mfisag = (SMr * Dmovea + CScenPC * DCen) / 1000000
        Else

            ' In the single-bar case, Rbar (the distance of the bar from the point barpos, ycen)
            ' is passed as both u1 and u2, with barpos as u3. When these pass FireTemP's
            ' thresholds, its formula replaces the table temperature.
            temp = barpos
            Rbar = Math.Sqrt(temp ^ 2 + ycen ^ 2)
            loc_U = Rbar
            BarLoc = temp

            Call FireTemP(TP, temp, Rbar, loc_U, BarLoc, fr, conc_type)
            If lError_Code Then Exit Sub

            Call Barstrength(FyT, TP)
            CSteel = barpy * FyT * Astir
            ' Ncb is the concrete depth that balances the bar force, and DCen is the bar's lever
            ' arm to the centre of that depth.
            Ncb = CSteel / fc / 1000

            DCen = slabdepth - Ncb / 2 - barpos + DepPen
            SMr = CSteel
            'Distance of bar from top of deck
            Dmovea = DCen + Ncb / 2
            ' The block depth is capped at a quarter of Dmovea, reducing the bar force with it;
            ' for Dmovea = 100 and Ncb = 30, fac = 25/30, so Ncb becomes 25 and SMr becomes 0.833
            ' × CSteel.
            If Ncb > Dmovea / 4 Then
                fac = Dmovea / 4 / Ncb
                Ncb = Ncb * fac
                SMr = CSteel * fac
                DCen = slabdepth - Ncb / 2 - barpos + DepPen
            End If
            ' The bar moment is spread per 1000 width using one bar per trug pitch.
            mfisag = DCen * SMr * 1000 / trug / 1000000.0
        End If

        '*********************************************
        'Hog
        mfihog = 0
        ' Hogging is skipped when design_option is 1, leaving mfihog at 0.
        If design_option <> 1 Then
            ' Dmovea is the depth of the mesh below the top, the base for the compression lever
            ' arms.
            Dmovea = slabdepth - dcovermain
            AcenTStl = 0
            ctResist = 0
            ' DT is reused as the number of strips across each half-layer, and m0 = 0.1 is the
            ' layer height added per pass.
            DT = 15
            m0 = 0.1

            ' Alpha is the wall slope (half the width difference over Deckht), so each layer's
            ' half-width grows by Alpha per unit height.
            Alpha = (top - bot) / 2 / Deckht
            CosAlpha = Math.Cos(Math.Atan(Alpha))
            YVar = 0

            BendCurv = 0
            Balance = 1
            ' Layers are added from the rib bottom until their concrete force exceeds Ttop, or
            ' until BendCurv passes 0.9·xoverd_hog·Dmovea.
            Do While True
                'Increase depth until fully mobilised in either concrete or reo
                BendCurv = BendCurv + m0
                If BendCurv > 0.9 * xoverd_hog * Dmovea Then Exit Do

                ' Ydev is the half-width of the rib at the mid-height of the current layer.
                Ydev = ycen + (BendCurv - m0 / 2) * Alpha
                Loc1 = Ydev / DT

                For Btm = 1 To DT
                    ' Ycom is the strip centre; Ciu is its distance from the sloping wall measured
                    ' normal to it, and temp takes whichever of that and the height BendCurv is
                    ' smaller.
                    Ycom = Btm * Loc1 - Loc1 / 2
                    Ciu = Ycom * CosAlpha
                    temp = Ciu
                    If BendCurv < temp Then temp = BendCurv
                    Rbar = temp
                    loc_U = Math.Sqrt((Ydev - Ycom + ycen) ^ 2 + BendCurv ^ 2)
                    BarLoc = BendCurv
                    'Conc Temp and Con pt combinations
                    Call FireTemP(TP, temp, Rbar, loc_U, BarLoc, fr, conc_type)
                    If lError_Code Then Exit Sub

                    ' Concstrength turns the strip temperature into a concrete strength factor.
                    Call Concstrength(FyT, TP, conc_type)

                    ' Strip force is strip width × layer height × factor × fc, doubled for both
                    ' halves of the rib, then scaled to a 1000 width. ctResist adds its moment
                    ' about the mesh.
                    Area = Loc1 * m0 * FyT * fc * 2
                    AcenTStl = AcenTStl + Area * 1000 / trug
                    ctResist = ctResist + Area * (slabdepth - dcovermain - BendCurv) * 1000 / trug
                Next Btm

                ' AcenTStl is cumulative across all layers so far, so this test compares the whole
                ' compression zone with the mesh force.
                If AcenTStl > Ttop Then Exit Do

            Loop
            ' Ccc is the force-weighted mean lever arm, and the moment uses whichever is smaller,
            ' Ttop or the compression force reached.
            Ccc = ctResist / AcenTStl

            If AcenTStl > Ttop Then
                mfihog = Ccc * Ttop / 1000000
            Else
                mfihog = Ccc * AcenTStl / 1000000
            End If

        End If

    End Sub

    '=============================================================
    'Finding fire temperature in the concrete
    Public Sub FireTemP(ByRef ctemp As Single, ByRef cc As Single, ByRef u1 As Single,
                        ByRef u2 As Single, ByRef u3 As Single, ByRef fr As Single, ByRef conc_type As Single)

        ' Returns in ctemp a temperature interpolated from FireDataArray. The row comes from fr
        ' and conc_type, and the column from cc in steps of 10. When u1 is non-zero and the
        ' distances are large enough, a closed-form value based on u1, u2 and u3 replaces it.
        Dim a As Single

        'Purpose: Computes fire temperature
        '
        'INPUT PARAMETERS:
        'cc      : concrete cover
        'u1      : embedment
        'u2      : periphery
        'u3      : distance
        'fr      : fire resistance period
        'ctemp   : concrete temperature (returned)

        Dim ik As Single

        ' Rows are odd for conc_type 0: fr 0→1, 30→3, 60→5 and so on to 240→13. conc_type 1 moves
        ' to the next even row.
        If fr = 0 Then
            a = 1
        ElseIf fr = 30 Then
            a = 3
        ElseIf fr = 60 Then
            a = 5
        ElseIf fr = 90 Then
            a = 7
        ElseIf fr = 120 Then
            a = 9
        ElseIf fr = 180 Then
            a = 11
        ElseIf fr = 240 Then
            a = 13
        End If

        If conc_type = 1 Then a = a + 1

        '
        'control bounds of cc
        '

        If cc <= 10 Then cc = 10.01
        ' cc is ByRef, so the clamp to 10.01–99.99 also changes the caller's variable.
        If cc >= 99.99 Then cc = 99.99

        Dim Ic2 As Single
        Dim dt As Single

        ' After the clamp, Ic2 runs from 1 to 9, so columns 1 to 10 are read. For cc = 25, Ic2 = 2
        ' and ctemp is halfway between columns 2 and 3.
        Ic2 = Int(cc / 10)
        Try
            ctemp = FireDataArray(a, Ic2) + (FireDataArray(a, (Ic2 + 1)) - FireDataArray(a, Ic2)) * (cc - 10 * Ic2) / 10
        Catch e As Exception
            ' A missing or too-short table throws here; the error fields are set and the sub
            ' returns without a value, so every caller checks lError_Code.
            lError_Code = -2147219504
            lError_Message = "Fire data are not supplied or insufficient. Use addFireDataMethod to supply fire data."
            lError_Source = "Sub FireTemp: Module: Fire.vb"
            Return
        End Try
        ' Rounds the interpolated temperature to the nearest whole number.
        ctemp = Int(ctemp + 0.5)

        ' Callers that pass u1 = 0 get the table value only.
        If u1 = 0 Then Exit Sub
        ' If any distance is below its threshold (50, 50, 35), ik stays 0 and the table value is
        ' kept.
        If u1 < 50 Or u2 < 50 Or u3 < 35 Then
            ik = 0
        Else

            ' dt is the reciprocal of the summed inverse square roots; u1 = u2 = u3 = 100 gives
            ' 1/0.3 = 3.33.
            dt = 1 / u1 ^ 0.5 + 1 / u2 ^ 0.5 + 1 / u3 ^ 0.5
            dt = 1 / dt

            ' Each fr has its own intercept and upper cap. For an fr not listed, ik stays 0 and
            ' the table value is kept.
            Select Case fr
                Case 60
                    ik = 1175 - 350 * dt
                    If ik > 810 Then ik = 810
                Case 90
                    ik = 1285 - 350 * dt
                    If ik > 880 Then ik = 880
                Case 120
                    ik = 1370 - 350 * dt
                    If ik > 930 Then ik = 930
                Case 180
                    ik = 1490 - 350 * dt
                    If ik > 1000 Then ik = 1000
                Case 240
                    ik = 1575 - 350 * dt
                    If ik > 1050 Then ik = 1050
            End Select

            ' For conc_type 1 the rise above 20 is cut by 10%; ik 500 becomes 452.
            If conc_type = 1 And ik <> 0 Then ik = 20 + (ik - 20) * 0.9
            ' A non-zero ik replaces the table temperature outright.
            If ik <> 0 Then ctemp = ik

        End If

    End Sub

    Public Sub Barstrength(ByRef fac As Single, ByRef t As Single)

        Dim yer As Single
        Dim kyT() As Single

        ' Index 0 is unused. Entries 1–12 are factors at every 100 of t, and the result is
        ' interpolated linearly between them.
        ReDim kyT(12)


        kyT(1) = 1
        kyT(2) = 1
        kyT(3) = 1
        kyT(4) = 0.94
        kyT(5) = 0.67
        kyT(6) = 0.4
        kyT(7) = 0.12
        kyT(8) = 0.11
        kyT(9) = 0.08
        kyT(10) = 0.05
        kyT(11) = 0.03
        kyT(12) = 0

        ' t is ByRef, so the caller's value is raised to 100.01 when lower; anything up to that
        ' gives kyT(1) = 1.
        If t < 100.01 Then t = 100.01
        yer = Int(t / 100)
        ' For t = 450, yer = 4 and fac = 0.94 + (0.67 − 0.94) × 0.5 = 0.805. yer + 1 must stay
        ' within 12, so t has to be below 1200.
        fac = kyT(yer) + (kyT(yer + 1) - kyT(yer)) * (t - yer * 100) / 100

    End Sub

    Public Sub Concstrength(ByRef fac As Single, ByRef t As Single, ByRef conc_type As Single)

        Dim yer As Single
        Dim kcT() As Single

        ' Same 100-step table lookup as Barstrength, with a separate table for each concrete type.
        ReDim kcT(12)

        ' conc_type 0 starts losing strength from the first entry; any other value keeps full
        ' strength to index 3.
        If conc_type = 0 Then
            kcT(1) = 0.95
            kcT(2) = 0.9
            kcT(3) = 0.85
            kcT(4) = 0.75
            kcT(5) = 0.6
            kcT(6) = 0.45
            kcT(7) = 0.3
            kcT(8) = 0.15
            kcT(9) = 0.08
            kcT(10) = 0.04
            kcT(11) = 0.01
            kcT(12) = 0
        Else
            kcT(1) = 1
            kcT(2) = 1
            kcT(3) = 1
            kcT(4) = 0.88
            kcT(5) = 0.76
            kcT(6) = 0.64
            kcT(7) = 0.52
            kcT(8) = 0.4
            kcT(9) = 0.28
            kcT(10) = 0.16
            kcT(11) = 0.04
            kcT(12) = 0
        End If

        If t < 100.01 Then t = 100.01
        yer = Int(t / 100)

        ' For conc_type 0 and t = 350, yer = 3 and fac = 0.85 + (0.75 − 0.85) × 0.5 = 0.80.
        fac = kcT(yer) + (kcT(yer + 1) - kcT(yer)) * (t - yer * 100) / 100


    End Sub

    '*********************************************************************************************
    '                         ***** ABF *****
    '*********************************************************************************************
    Public Sub ABF(ByRef FAIL As Boolean)

        ' Runs the fibre-beam fire analysis: the span is split into 49 segments, and the load
        ' moments are built with the central reaction P_cen as the unknown. P_cen is raised in
        ' steps; later the support curvature FindPhi is raised instead. Each trial runs find_rots
        ' and integrates the deflection until the support deflection is within ±10 or is
        ' secant-interpolated to zero. It then writes sampled moments and deflections, reactions,
        ' bond stresses and summary values to the Fire arrays and globals. FAIL is only ever set
        ' False.
        Dim P_cen_old As Single
        Dim PhiVal As Single, eavVal As Single, Moment As Single, M As Single
        Dim N As Single, dMom As Single, Rd As Single, VS As Single
        Dim CDIFF As Single, Defl As Single, DefT As Single, dN0 As Single
        Dim alpha As Single, MxTSE As Single, Ptest_low As Single
        Dim Mom_Change_Max As Single, Mom_Change_Min As Single, P_trialADJ As Single
        Dim Increase_Fac As Single, Var_SI As Single, amDepth As Single
        Dim Fibre_Beam_Ave_Moment As Single, Loc_mom_int As Single
        Dim NPos As Long
        Dim niFlag As Boolean
        Dim Loc As Long
        Dim i As Single
        Dim j As Integer
        Dim Fires As Integer

        ' Nothing runs unless the fibre data flag is set.
        If Fibre.Flag = False Then Exit Sub

        ' Resets the module-level outputs and flags that find_rots, Support_moment and the loop
        ' read.
        MaxRot = False                  'set start point condition
        msg = ""                        'reset the message from fire code.
        Defl_max = 0
        ReactA_Tot = 0
        ReactB_Tot = 0

        Dim rw_out As Long = 1
        ' nseg = 49 is used by find_rots, Support_moment and ssdesign, so it has to be set before
        ' any of them runs.
        nseg = 49

        ' Mom_Res is rewritten in place by Modify_MRCurve, so the reference yield is moved to
        ' Deck.py afterwards; the reduction is then applied again only if Deck.py falls further.
        If Deck.py < Deck.FibreDataRefYield Then
            Call Modify_MRCurve()
            Call_Modify_MRCurve = False
            Deck.FibreDataRefYield = Deck.py
        End If

        numPtL = NUMALR
        'load point load info
        If numPtL > 0 Then
            ' Point loads: magnitude (scaled by 1000), width and position are copied from
            ' lLoad.ALR columns 1, 2 and 4.
            ReDim PtL(numPtL), PtWid(numPtL), locPtL(numPtL)

            For Loc = 1 To numPtL
                PtL(Loc) = lLoad.ALR(Loc, 1) * 1000
                PtWid(Loc) = lLoad.ALR(Loc, 2)
                locPtL(Loc) = lLoad.ALR(Loc, 4)
            Next Loc
        End If


        ' Partial distributed loads: intensity, width, start and end come from lLoad.all columns
        ' 1, 2, 4 and 5.
        numAD = NUMALL 'uni directional loads
        If numAD > 0 Then
            ReDim ADL(numAD), ADLWid(numAD), ADL_start(numAD), ADL_end(numAD)

            For Loc = 1 To numAD
                ADL(Loc) = lLoad.all(Loc, 1)
                ADLWid(Loc) = lLoad.all(Loc, 2)
                ADL_start(Loc) = lLoad.all(Loc, 4)
                ADL_end(Loc) = lLoad.all(Loc, 5)
            Next Loc
        End If

        ' Var_SI is the uniform load used for every segment's base moment.
        Var_SI = Fire.SLW + FIL

        ' Both extremes start at 0, so Min_mom ends at 0 or below and Max_mom at 0 or above; they
        ' are kept at 1e6 times Mom_Res, the scale used by Fire.mom.
        Min_mom = 0
        Max_mom = 0

        'Determine min and max points on MR curve
        Loc = 1
        Do
            PhiVal = Phi(Loc)
            M = Mom_Res(Loc)

            If Min_mom > M * 1000000.0 Then
                Min_mom = M * 1000000.0
                Phi_Min_mom = PhiVal
            End If

            If Max_mom < M * 1000000.0 Then
                Max_mom = M * 1000000.0
                Phi_Max_mom = PhiVal
            End If
            Loc = Loc + 1
        Loop Until Loc > DataPts

        '------------------------------------------------------------------
        'Determine sign of sagging moment point (+ve)
        '------------------------------------------------------------------
        Loc = 1
        ' rw_pos(1) becomes the first positive Mom_Res point that follows a negative one.
        ' find_rots starts every search there, so the curve has to contain such a change of sign.
        Do While True
            If Mom_Res(Loc) < 0 Then
                sign = -1
            ElseIf Mom_Res(Loc) > 0 And sign = -1 Then
                sign = 1
                rw_pos(1) = Loc
                Exit Do
            End If
            Loc = Loc + 1
        Loop

        ' Phi_max is the curvature giving a strain of 0.15 over half of Slab.h. FindPhi_inc splits
        ' the range from the peak-moment curvature to Phi_max into 100 steps.
        max_strain = 0.15

        'Phi full concrete tension
        Phi_max = 2 * (max_strain) / Slab.h
        'Increment size for curvature that produces full concrete tension
        FindPhi_inc = (Phi_max - Phi_Max_mom) / 100

        ' And binds tighter than Or here, so a single span, or either span under 3000 with
        ' span/Slab.h below 16, goes to the simply supported design.
        FAIL = False


        'If L/d is less than 16 check section as RC slab
        'No section (single or double/two-way) can be designed less than 3.000m in span
        If SpanType = spanType_index.stSINGLE Or Fire.Span1 < 3000 And Fire.Span1 / Slab.h < 16 Or Fire.Span2 < 3000 And Fire.Span2 / Slab.h < 16 Then
            ' ssdesign relies on the load arrays filled above.
            Call ssdesign(rw_out)
            Exit Sub
        End If

        'determine reinforcement at support

        If Fire.Span1 = Fire.Span2 Then
            ' Equal spans give segS = Int(25.5) = 25, the middle segment. Otherwise, for example,
            ' FibreSpan 9800 and Span1 4000 give segments of 200 and segS = 21.
            segS = Int(nseg / 2 + 1)
        Else
            segS = Int(Fire.Span1 / (Fire.FibreSpan / 49)) + 1
            Loc_mom_int = (segS - 0.5) * (Fire.FibreSpan / 49)
        End If


        For i = 1 To nseg
            xl = Fire.FibreSpan * (i - 0.5) / nseg
            ' Each segment midpoint gets −w·x·(L − x)/2, so sagging load moments are negative; for
            ' w = 0.01, L = 6000 and x = 3000 this is −45000.
            Fire.mom(i) = -Var_SI * xl * (Fire.FibreSpan - xl) / 2
        Next i

        If numPtL > 0 Then
            SumPtLa = 0
            SumPtLb = 0
            For Loc = 1 To numPtL
                ' Reaction A is the sum of P·(L − a)/L. Each load then adds P·(x − a) only at
                ' midpoints beyond its position a.
                SumPtLa = SumPtLa + PtL(Loc) * (Fire.FibreSpan - locPtL(Loc))
                SumPtLb = SumPtLb + PtL(Loc) * locPtL(Loc)
            Next Loc

            ReactionA = SumPtLa / Fire.FibreSpan
            ReactionB = SumPtLb / Fire.FibreSpan

            For i = 1 To nseg
                xl = Fire.FibreSpan * (i - 0.5) / nseg
                PtL_mom = -ReactionA * xl
                For j = 1 To numPtL
                    ' Strictly greater, so a load exactly at a midpoint does not act on that
                    ' midpoint.
                    If xl > locPtL(j) Then
                        PtL_mom = PtL_mom + (PtL(j) * (xl - locPtL(j)))
                    End If
                Next j
                Fire.mom(i) = Fire.mom(i) + PtL_mom
            Next i
            ReactA_Tot = ReactA_Tot + ReactionA
            ReactB_Tot = ReactB_Tot + ReactionB
        End If

        If numAD > 0 Then
            SumADLa = 0
            SumADLb = 0
            For Loc = 1 To numAD
                ' Each load's resultant, intensity × length, acts at its centre, and the reactions
                ' are found from that.
                SumADLa = SumADLa + ADL(Loc) * (ADL_end(Loc) - ADL_start(Loc)) * (Fire.FibreSpan - (ADL_start(Loc) + (ADL_end(Loc) - ADL_start(Loc)) / 2))
                SumADLb = SumADLb + ADL(Loc) * (ADL_end(Loc) - ADL_start(Loc)) * (ADL_start(Loc) + (ADL_end(Loc) - ADL_start(Loc)) / 2)
            Next Loc

            ReactionA = SumADLa / Fire.FibreSpan
            ReactionB = SumADLb / Fire.FibreSpan

            For i = 1 To nseg
                xl = Fire.FibreSpan * (i - 0.5) / nseg
                ADL_mom = -ReactionA * xl
                For j = 1 To numAD
                    ' Inside the loaded length the moment grows as w(x − s)²/2; past the end the
                    ' full resultant acts about its centre.
                    If xl > ADL_start(j) And xl < ADL_end(j) Then
                        ADL_mom = ADL_mom + (ADL(j) * (xl - ADL_start(j)) * (xl - ADL_start(j)) / 2)
                    ElseIf xl > ADL_end(j) Then
                        ADL_mom = ADL_mom + (ADL(j) * (ADL_end(j) - ADL_start(j)) * (xl - ADL_end(j) + (ADL_end(j) - ADL_start(j)) / 2))
                    End If
                Next j
                Fire.mom(i) = Fire.mom(i) + ADL_mom
            Next i
            ReactA_Tot = ReactA_Tot + ReactionA
            ReactB_Tot = ReactB_Tot + ReactionB
        End If

        ' dMom is the load moment at the support segment, the base from which the trial reaction
        ' has to work.
        dMom = Fire.mom(segS)           'fibmom

        For Loc = 1 To nseg
            xl = Fire.FibreSpan * (Loc - 0.5) / nseg
        Next Loc

        ' Deflection limit uses half the span, (L/2)²/(400·Slab.h).
        Defl_limit = (Fire.FibreSpan / 2) ^ 2 / (400 * Slab.h)

        N = DataPts
        Moment = Mom_Res(N)
        PhiVal = Phi(N)
        eavVal = eav(N)

        xl = Fire.FibreSpan * (segS - 0.5) / nseg
        ' amDepth is the share of P_cen carried by reaction A for a support at xl; for xl = 3000
        ' in 6000 it is 0.5.
        amDepth = (Fire.FibreSpan - xl) / Fire.FibreSpan
        Fibre_Beam_Ave_Moment = (Moment * 1000000.0 - Fire.mom(segS)) / (xl * amDepth)

        alpha = 0.99
        ' MxTSE is the reaction that brings the support moment to 99% of the peak hogging moment;
        ' the factor 4/L is the midspan relation between a point load and its moment.
        MxTSE = (Max_mom * alpha - dMom) * 4 / Fire.FibreSpan

        'Calculate max Moment for fibre
        Mom_Change_Max = MxTSE

        alpha = 0.985
        Ptest_low = Min_mom
        ' Lower bound uses 98.5% of Min_mom and is clamped at 0 so the search never starts from a
        ' downward reaction.
        Mom_Change_Min = (Ptest_low * alpha - dMom) * 4 / Fire.FibreSpan
        If Mom_Change_Min < 0 Then Mom_Change_Min = 0
        P_trialADJ = Mom_Change_Min

        ' Twenty steps span the bounds. If the range is negative, MxTSE/100 is used instead.
        Increase_Fac = (MxTSE - Mom_Change_Min) / 20

        rw_out = rw_out + 1
        '*****************FIBRE*****************************
        CDIFF = -10 ^ 27
        ' NPos counts iterations: after 50 the search jumps to MxTSE, and after 10000 it gives up
        ' with msg "Error".
        NPos = -1
        If Increase_Fac < 0 Then Increase_Fac = MxTSE / 100
        found = 0
        High_Rot = False
        Pass = False
        LastStep = False
        ' P_cen starts at the lower bound. found = 1 means a secant estimate is being checked
        ' rather than a new step taken.
        P_cen = Mom_Change_Min
        niFlag = False
        First_Pass = True
        lastR = False
        Do While True
            NPos = NPos + 1
            ' Forces the last load step so the search cannot stall below MxTSE.
            If NPos > 50 AndAlso (P_cen < MxTSE And High_Rot = False And LastStep = False) Then P_cen = MxTSE : LastStep = True : found = 0 : High_Rot = True
            If NPos > 10000 Then msg = "Error" : Exit Do                        'Just to make sure program does not fall over.

            ' In load mode P_cen steps up; in curvature mode FindPhi steps up and Support_moment
            ' derives P_cen from the curve.
            If found = 0 And High_Rot = False Then
                P_cen = P_cen + Increase_Fac
            ElseIf found = 0 And High_Rot = True Then
                FindPhi = FindPhi + FindPhi_inc
                Call Support_moment()
            End If
            '---------------------------------------------------------------------
            'Check moment limits
            '---------------------------------------------------------------------
            If P_cen > MxTSE And High_Rot = False And LastStep = True And found = 0 Then
                ' Once the final load step overshoots MxTSE, the search switches to curvature
                ' control, starting at the curvature of peak moment.
                High_Rot = True
                FindPhi = Phi_Max_mom
                Call Support_moment()
            ElseIf P_cen > MxTSE And LastStep = False Then
                ' A sagging failure found on the previous find_rots ends the run once P_cen passes
                ' MxTSE; otherwise P_cen is pinned to MxTSE for one more step.
                If SagFail = True Then
                    Pass = False
                    msg = "Sag Failure"
                    Exit Do
                End If
                LastStep = True
                P_cen = Mom_Change_Max
            End If
            '---------------------------------------------------------------------
            'Determine bending moments with new mom change value
            '---------------------------------------------------------------------
            For Loc = 1 To nseg
                ' Adj_mom adds the moment of an upward P_cen at the support: amDepth·P_cen·x on
                ' the left, less P_cen·(x − support) on the right.
                xl = Fire.FibreSpan * (Loc - 0.5) / nseg
                If Loc > segS Then
                    Fire.Adj_mom(Loc) = Fire.mom(Loc) + (P_cen * amDepth * xl - P_cen * (xl - (segS - 0.5) * Fire.FibreSpan / nseg))
                Else
                    Fire.Adj_mom(Loc) = Fire.mom(Loc) + (P_cen * amDepth * xl)
                End If
            Next Loc
            '---------------------------------------------------------------------

            Call find_rots()
            ' Each segment's length is stretched by its mean strain eavv.
            For Loc = 1 To nseg               'Require length of each element
                Ln(Loc) = (Fire.FibreSpan / nseg) * (1 + Fire.eavv(Loc))
            Next Loc

            dN0 = 0
            Defl = 0
            DefT = 0

            'Calculate the deflection of the beam............
            If NoSolution = False Then
                ' Each segment is an arc of angle curv and radius Ln/curv. The running slope dN0
                ' carries the rotation along, Defln takes the rise at each segment midpoint and
                ' DefT the rise at its end.
                For i = 1 To nseg
                    PhiVal = Fire.curv(i)
                    Rd = Ln(i) / PhiVal
                    Defln(i) = DefT + Rd * (Math.Cos(dN0 + PhiVal / 2) - Math.Cos(dN0))
                    Defl = Defl + Rd * (Math.Sin(dN0 + PhiVal) - Math.Sin(dN0))
                    DefT = DefT + Rd * (Math.Cos(dN0 + PhiVal) - Math.Cos(dN0))
                    dN0 = dN0 + PhiVal
                Next i
                '-----------------------------------------------------------------------------------------------------------------
                'Correct the relative rotations due to support movement about the support at midspan due to the change in moment
                '------------------------------------------------------------------------------------------------------------------
                For i = 1 To nseg
                    ' Subtracting the straight line to DefT brings the far end back to zero. The
                    ' sign is flipped so that sagging deflection is positive.
                    Defln(i) = -(Defln(i) - DefT * (i - 0.5) / nseg)
                Next i
                '-----------------------------------------------------------------------------------------------------------------
                For Loc = 1 To nseg
                    ' ADefl removes the support's own movement as a triangle that peaks at segS
                    ' and returns to zero at 2·segS.
                    If Loc <= segS Then
                        Fire.ADefl(Loc) = Defln(Loc) - Defln(segS) * (Loc / segS)
                    Else
                        Fire.ADefl(Loc) = Defln(Loc) - Defln(segS) * ((segS - Math.Abs(Loc - segS)) / segS)
                    End If

                    If Fire.ADefl(Loc) > Defl_max Then Defl_max = Fire.ADefl(Loc)
                Next Loc
                '-----------------------------------------------------------------------------------------------------------------
            End If

            'Check if excessive hogging advanced by more than 10mm
            If Defln(segS) < -10 And First_Pass Then Pass = False : Exit Do
            ' A support pushed up by more than 10 on the first trial ends the run without a pass.
            First_Pass = False
            Limits = False

            ' A secant estimate is accepted when the support deflection is within ±10. Otherwise
            ' load mode nudges P_cen one step and skips to find_plot, and curvature mode moves
            ' FindPhi by a fifth of a step (a full step back if MaxRot) and recomputes P_cen.
            If found = 1 And Not NoSolution Then
                If High_Rot = False Then
                    If Defln(segS) > 10 Then found = 0 : P_cen = P_cen + Increase_Fac : Limits = True : GoTo find_plot
                    If Defln(segS) < -10 Then found = 0 : Limits = True : P_cen = P_cen - Increase_Fac : GoTo find_plot
                    Pass = True
                    Exit Do
                ElseIf High_Rot = True Then

                    If Defln(segS) > 10 Then
                        FindPhi = FindPhi + FindPhi_inc / 5 : Limits = True : Call Support_moment()
                    ElseIf Defln(segS) < -10 Then
                        found = 0
                        Limits = True
                        If MaxRot = True Then
                            FindPhi = FindPhi - FindPhi_inc
                        Else
                            FindPhi = FindPhi - FindPhi_inc / 5
                        End If
                        Call Support_moment()
                    Else
                        Pass = True
                        Exit Do
                    End If

                End If
            End If

' Pass is set here when neither failure flag is up, and cleared at the bottom of the loop. Only
' the exits taken before that point can leave it set.
find_plot:
            If SagFail = False And HogFail = False And Pass = False Then Pass = True

            'sagging in exceeds maximum
            If Pass = False And High_Rot = True And SagFail = True Then
                ' In curvature mode a sagging failure ends the search with msg "Failed".
                msg = "Failed"
                Exit Do
            End If

            If Defln(segS) < 1 And Not NoSolution And Limits = False Then
                If High_Rot = False Then
                    ' Once the support deflection drops below 1, the next step becomes a tenth of
                    ' the last change (at least 50).
                    Increase_Fac = Math.Abs(P_cen - P_cen_old) / 10
                    If Increase_Fac < 50 Then Increase_Fac = 50
                    ' Secant on the zero crossing: with P_cen_old = 1000 at deflection 5 and P_cen
                    ' = 1200 at −3, the estimate is (1200·5 + 1000·3)/8 = 1125.
                    P_cen = (P_cen * Def_prev - P_cen_old * Defln(segS)) / (Def_prev - Defln(segS))
                    found = 1
                Else
                    ' Curvature mode applies the same secant to FindPhi, then Support_moment
                    ' recomputes P_cen and the support values.
                    FindPhi = (FindPhi * Def_prev - FindPhi_prev * Defln(segS)) / (Def_prev - Defln(segS))
                    found = 1
                    Call Support_moment()
                End If
            ElseIf Not NoSolution And Limits = False Then
                'don't update if point not on EHB
                Def_prev = Defln(segS)
                ' Stores the last point above the crossing for the next secant; trials flagged by
                ' Limits or NoSolution are not stored.
                If High_Rot = False Then
                    P_cen_old = P_cen
                    FindPhi_prev = Fire.Rotation(segS)
                Else
                    FindPhi_prev = FindPhi
                End If
            End If
            'check if RMAX reached
            If (High_Rot = True And MaxRot = True) And found = 0 Then Exit Do
            ' Cleared here so that only an early exit in the next pass leaves Pass set.
            Pass = False
        Loop
        '***********************************************************************************************
        Fires = 0
        ' Output points 1–5 sit at segments 1, 4, 7, 10 and 13. Point 1 is forced to zero (the end
        ' support), and point 5 reads segment 12.
        For Loc = 1 To 13 Step 3
            Fires = Fires + 1
            If Loc = 1 Then
                Fire.xi(Fires) = 0
                Fire.Mi(Fires) = 0
                Fire.di(Fires) = 0
            ElseIf Loc = 13 Then
                xl = Fire.FibreSpan * ((12 - 0.5) / nseg)
                Fire.xi(Fires) = xl / 1000
                Fire.Mi(Fires) = Fire.Adj_mom(12) / 1000000
                Fire.di(Fires) = Fire.ADefl(12)
            Else
                xl = Fire.FibreSpan * ((Loc - 0.5) / nseg)
                Fire.xi(Fires) = xl / 1000
                Fire.Mi(Fires) = Fire.Adj_mom(Loc) / 1000000
                Fire.di(Fires) = Fire.ADefl(Loc)
            End If
        Next Loc
        '
        'deflection at centre
        For i = 13 To segS Step 3
            ' Continues every third segment from 13. When the counter reaches 10, i is set to
            ' segS, which takes that segment as the last point and ends the loop.
            Fires = Fires + 1
            If Fires = 10 Then i = segS
            xl = Fire.FibreSpan * ((i - 0.5) / nseg)
            Fire.xi(Fires) = xl / 1000
            Fire.Mi(Fires) = Fire.Adj_mom(i) / 1000000
            Fire.di(Fires) = Fire.ADefl(i)
        Next i

        'Support reactions
        Fire.Ri(2) = (P_cen / 1000)
        ' Ri(1) and Ri(3) share half the uniform load each, less their parts of P_cen, so Ri(1) +
        ' Ri(2) + Ri(3) = w·L. Point and distributed load reactions are added when present.
        If numAD = 0 And numPtL = 0 Then
            VS = Var_SI * Fire.FibreSpan / 2
            Fire.Ri(1) = (VS - amDepth * P_cen) / 1000
            Fire.Ri(3) = (VS - (1 - amDepth) * P_cen) / 1000
        Else
            VS = Var_SI * Fire.FibreSpan / 2
            Fire.Ri(1) = (ReactA_Tot + VS - amDepth * P_cen) / 1000
            Fire.Ri(3) = (ReactB_Tot + VS - (1 - amDepth) * P_cen) / 1000
        End If

        ' Finds the most negative (largest sagging) moment from the left end up to the support,
        ' and records its segment in Max_Stat.
        Max_App_Mom = 0
        For j = 1 To segS
            If Fire.Adj_mom(j) < Max_App_Mom Then
                Max_App_Mom = Fire.Adj_mom(j)
                Max_Stat = j
            End If
        Next j

        '*********************************************************************
        'Calculate bond force

        If Pass = True Then

            ' Bond output is built only for a passing solution.
            OutputBendingDeflectionTable = True

            'Calculate Fibre Bond stress
            FForce_Max = 0
            For i = 1 To nseg
                xl = Fire.FibreSpan * ((i - 0.5) / nseg)
                ' For a continuous fibre beam, bond length is the distance to the nearer of the
                ' end and the centre of FibreSpan. When Single_Span is True, bond_len keeps its
                ' previous value.
                If Single_Span = False Then
                    ' calculate bond length
                    If xl < Fire.FibreSpan / 2 Then
                        bond_len = MIN(xl, Fire.FibreSpan / 2 - xl)
                    ElseIf xl >= Fire.FibreSpan / 2 Then
                        bond_len = MIN(Fire.FibreSpan - xl, xl - Fire.FibreSpan / 2)
                    End If

                End If

                If bond_len <> 0 Then
                    ' Bond stress is the deck force spread over Deck.Ap/Deck.t times the bond
                    ' length. A zero length gives 0 rather than dividing by it.
                    Fire.FBond(i) = Fire.Force(i) * 1000 / ((Deck.Ap / Deck.t) * bond_len)
                Else
                    Fire.FBond(i) = 0
                End If

                ' Keeps the segment with the largest deck force, whose values are reported below.
                If Fire.Force(i) > FForce_Max Then
                    FForce_Max = Fire.Force(i)
                    BLen_Max = bond_len
                    Bond_Stat = i
                End If

            Next i

            rw_out = rw_out + 2
            rw_out = rw_out + 1

            Loc = segS + 1
            xl = Fire.FibreSpan * ((Loc - 0.5) / nseg)

        Else

            OutputBendingDeflectionTable = False

        End If


        ' Summary moments are scaled back by 1e6 to the units of Mom_Res.
        FibreMaxSupMom = Fire.Adj_mom(segS) / 1000000
        FibreMaxSpanLoc = Fire.FibreSpan * ((Max_Stat - 0.5) / nseg) / 1000
        FibreMaxSpanMom = (Fire.Adj_mom(Max_Stat) / 1000000)

        ' Bond_Stat is only set when a passing solution had a positive deck force.
        If Bond_Stat > 0 Then
            FibreForceinSteelDeck = Fire.Force(Bond_Stat)
            FibreAppliedShear = Fire.FBond(Bond_Stat)
        End If

        FibreShearBondCapacity = FBond_Lim

    End Sub
    '*********************************************************************************************
    '         END OF MAIN ROUTINE
    '*********************************************************************************************

    '*********************************************************************************************
    '         GENERAL SUBROUTINE
    '*********************************************************************************************
    'Modify the moment rotation/strain curve to incorporate a reduced yield stress
    Public Sub Modify_MRCurve()

        ' Lowers every moment point on the curve in proportion to the drop from
        ' Deck.FibreDataRefYield to Deck.py. Each point's deck-force moment is rescaled about its
        ' own lever arm and the concrete share is kept.
        Dim Loc As Single

        'Reduce moment curve moments due to reduction in yield stress
        For Loc = 1 To DataPts

            ' Points with zero deck force have no steel share and are copied unchanged.
            If DeckForce(Loc) <> 0 Then
                'Find lever arm
                LA(Loc) = DMom(Loc) / DeckForce(Loc)

                'Find reduced steel force
                Mod_DForce(Loc) = DeckForce(Loc) / Deck.FibreDataRefYield * Deck.py

                'Find reduced DataPts moment contribution due to steel
                Mod_DMom(Loc) = Mod_DForce(Loc) * LA(Loc)

                ' Example: Mom_Res 50, DMom 30, DeckForce 300 gives a lever arm of 0.1. A ratio
                ' py/ref of 0.8 gives force 240 and moment 24, so the new point is 50 − 30 + 24 =
                ' 44.
                Mod_DMom(Loc) = Mod_DForce(Loc) * LA(Loc)

                'Define sign of data point according to the MRCurve
                If Mom_Res(Loc) < 0 Then
                    ' A point with Mom_Res exactly 0 keeps the sign from the point before, since
                    ' sign is module-level.
                    sign = -1
                ElseIf Mom_Res(Loc) > 0 Then
                    sign = 1
                End If

                'Determine the full DataPts moment using the modified steel moment
                Mod_Mom(Loc) = sign * (Math.Abs(Mom_Res(Loc)) - Math.Abs(DMom(Loc))) + Mod_DMom(Loc)
            Else
                Mod_Mom(Loc) = Mom_Res(Loc)
            End If

        Next Loc

        'Write new MRCurve points to global variable arrays
        For Loc = 1 To DataPts
            ' Results are written back into Mom_Res only after all points are computed, so each
            ' point reads its original moment.
            Mom_Res(Loc) = Mod_Mom(Loc)
        Next Loc

    End Sub

    '*****************************************************************************************************
    '                      SUPPORT MOMENT
    '*****************************************************************************************************
    'Determines the support moment contributed to the main moment - used to prevent compressive concrete zone
    Public Sub Support_moment()
        'Search from top to bottom.
        'Find first point that phi crosses required Phi.
        NoSolution = False                                          'resets the nosolution selection for exiting the sub.
        ' Scans the curve from its last point down for the first Phi below FindPhi. It
        ' interpolates the support moment, strain and curvature between that point and the one
        ' above, then derives P_cen from the moment. NoSolution is set when the scan reaches point
        ' 1, and MaxRot when even the last point lies below FindPhi.
        MaxRot = False                                              'Maximum rotation point reached
        Dim PhiE As Single, MomE As Single, eavE As Single
        Dim Pphi As Single, PMom As Single, Peav As Single
        Dim k As Single
        Dim j As Single

        ' j trails k by one, so on exit Phi(k) < FindPhi ≤ Phi(j) brackets the target.
        k = DataPts
        Do While True
            If k = 1 Then
                NoSolution = True                                   'if nothing is found EXIT
                Exit Do
            End If
            If Phi(k) < FindPhi Then
                'THE CURVATURE IS BIGGER THAN THE SLAB CONCRETE CURVATURE CAN TAKE
                If k = DataPts And Phi(k) <= FindPhi Then
                    ' FindPhi lies beyond the end of the curve, so the curve is clamped to its
                    ' last point instead of being extrapolated.
                    MaxRot = True
                End If
                Exit Do
            End If
            j = k
            k = k - 1
        Loop
        'interpolate

        If NoSolution = False And MaxRot = False Then
            PhiE = Phi(j)
            MomE = Mom_Res(j)
            eavE = eav(j)

            Pphi = Phi(k)
            PMom = Mom_Res(k)
            Peav = eav(k)

            ' Linear interpolation in Phi between points j and k gives the moment; eavv is
            ' interpolated the same way.
            Fire.Moment(segS) = MomE - ((PMom - MomE) * ((FindPhi - PhiE) / (PhiE - Pphi)))
            Fire.Rotation(segS) = FindPhi
            Fire.eavv(segS) = eavE - ((Peav - eavE) * ((FindPhi - PhiE) / (PhiE - Pphi)))
            ' curv holds the rotation over one segment, curvature times segment length, as the
            ' deflection integration in ABF expects.
            Fire.curv(segS) = FindPhi * Fire.FibreSpan / nseg

        End If

        If MaxRot Then
            Fire.Rotation(segS) = Phi(k)
            Fire.Moment(segS) = Mom_Res(k)
            Fire.eavv(segS) = eav(k)
            Fire.curv(segS) = Fire.Rotation(segS) * Fire.FibreSpan / nseg
        End If


        xl = Fire.FibreSpan * (segS - 0.5) / nseg
        ' P_cen comes from solving Adj_mom(segS) = mom(segS) + P_cen*amDepth*xl, with amDepth =
        ' (FibreSpan - xl)/FibreSpan as in ABF. The central reaction then gives exactly the curve
        ' moment at support curvature FindPhi.
        P_cen = ((Fire.Moment(segS) * 1000000.0 - Fire.mom(segS)) / (xl * (Fire.FibreSpan - xl) / Fire.FibreSpan))


    End Sub
    '*********************************************************************************************
    '                       ** SSDESIGN **
    '*********************************************************************************************
    'Design of single span slabs and slabs checked as simply supported
    '
    Public Sub ssdesign(ByRef rw_out As Long)

        ' Analyses the slab as simply supported over Fire.Span1 with no central reaction. It
        ' reuses the load arrays filled by ABF, takes moments to curvatures through find_rots,
        ' integrates the deflection, and writes sampled results, reactions and bond values to the
        ' Fire arrays. Pass depends only on SagFail.
        Dim PhiVal As Single, CDIFF As Single, Defl As Single, DefT As Single
        Dim Rd As Single, dMom As Single, VL As Single, dN0 As Single
        Dim Var_SI As Single
        Dim Loc As Integer, Fires As Integer, j As Integer
        Dim i As Single
        Dim niFlag As Boolean

        ' The fibre span is replaced by Span1, so every moment and output here refers to that
        ' span.
        Fire.FibreSpan = Fire.Span1

        Var_SI = Fire.SLW + FIL

        ' With nseg 49, segS = 25, the middle segment; it is used only for the search range of the
        ' largest moment.
        segS = Int(nseg / 2 + 1)

        ' The load moments here are built the same way as in ABF, with sagging negative.
        For i = 1 To nseg
            xl = Fire.FibreSpan * (i - 0.5) / nseg
            Fire.mom(i) = -Var_SI * xl * (Fire.FibreSpan - xl) / 2

        Next i

        'point load contributions
        If numPtL > 0 Then
            SumPtLa = 0
            SumPtLb = 0
            For Loc = 1 To numPtL
                SumPtLa = SumPtLa + PtL(Loc) * (Fire.FibreSpan - locPtL(Loc))
                SumPtLb = SumPtLb + PtL(Loc) * locPtL(Loc)
            Next Loc

            ReactionA = SumPtLa / Fire.FibreSpan
            ReactionB = SumPtLb / Fire.FibreSpan

            For i = 1 To nseg

                xl = Fire.FibreSpan * (i - 0.5) / nseg
                PtL_mom = -ReactionA * xl
                For j = 1 To numPtL
                    If xl > locPtL(j) Then
                        PtL_mom = PtL_mom + (PtL(j) * (xl - locPtL(j)))
                    End If
                Next j
                Fire.mom(i) = Fire.mom(i) + PtL_mom

            Next i
            ReactA_Tot = ReactA_Tot + ReactionA
            ReactB_Tot = ReactB_Tot + ReactionB
        End If

        'distributed load contributions
        If numAD > 0 Then
            SumADLa = 0
            SumADLb = 0
            For Loc = 1 To numAD
                SumADLa = SumADLa + ADL(Loc) * (ADL_end(Loc) - ADL_start(Loc)) * (Fire.FibreSpan - (ADL_start(Loc) + (ADL_end(Loc) - ADL_start(Loc)) / 2))
                SumADLb = SumADLb + ADL(Loc) * (ADL_end(Loc) - ADL_start(Loc)) * (ADL_start(Loc) + (ADL_end(Loc) - ADL_start(Loc)) / 2)
            Next Loc

            ReactionA = SumADLa / Fire.FibreSpan
            ReactionB = SumADLb / Fire.FibreSpan

            For i = 1 To nseg

                xl = Fire.FibreSpan * (i - 0.5) / nseg
                ADL_mom = -ReactionA * xl
                For j = 1 To numAD
                    If xl > ADL_start(j) And xl < ADL_end(j) Then
                        ADL_mom = ADL_mom + (ADL(j) * (xl - ADL_start(j)) * (xl - ADL_start(j)) / 2)
                    ElseIf xl > ADL_end(j) Then
                        ADL_mom = ADL_mom + (ADL(j) * (ADL_end(j) - ADL_start(j)) * (xl - ADL_end(j) + (ADL_end(j) - ADL_start(j)) / 2))
                    End If
                Next j

                Fire.mom(i) = Fire.mom(i) + ADL_mom
            Next i
            ReactA_Tot = ReactA_Tot + ReactionA
            ReactB_Tot = ReactB_Tot + ReactionB
        End If

        '-------------------------------------------------------------------------------------------------

        dMom = Fire.mom(segS)           'fibmom

        Loc = nseg
        xl = Fire.FibreSpan * (Loc - 0.5) / nseg

        ' Limit uses the full span, L²/(400·Slab.h), unlike the half-span limit in ABF.
        Defl_limit = Fire.FibreSpan ^ 2 / (400 * Slab.h)

        '-------------------------------------------------------------------------------------------------
        CDIFF = -10 ^ 27

        '-------------------------------------------------------------
        '                    Some Initial Data
        found = 0
        High_Rot = False
        LastStep = False
        P_cen = 0
        niFlag = False
        First_Pass = True
        lastR = False
        ' With no central support, the adjusted moments equal the load moments.
        For Loc = 1 To nseg
            xl = Fire.FibreSpan * (Loc - 0.5) / nseg
            Fire.Adj_mom(Loc) = Fire.mom(Loc)
        Next Loc
        '---------------------------------------------

        Call find_rots()
        ' find_rots fills curv, eavv and Force for every segment, and segS is interpolated only
        ' when High_Rot is False; lengths are stretched by strain as in ABF.
        For Loc = 1 To nseg
            Ln(Loc) = (Fire.FibreSpan / nseg) * (1 + Fire.eavv(Loc))
        Next Loc

        dN0 = 0
        Defl = 0
        DefT = 0

        'Calculate the deflection of the beam............
        If NoSolution = False Then
            ' Same arc integration as ABF. ADefl is simply the deflection measured from the chord
            ' between the two ends.
            For i = 1 To nseg
                PhiVal = Fire.curv(i)
                Rd = Ln(i) / PhiVal
                Defln(i) = DefT + Rd * (Math.Cos(dN0 + PhiVal / 2) - Math.Cos(dN0))
                Defl = Defl + Rd * (Math.Sin(dN0 + PhiVal) - Math.Sin(dN0))
                DefT = DefT + Rd * (Math.Cos(dN0 + PhiVal) - Math.Cos(dN0))
                dN0 = dN0 + PhiVal
            Next i
            ''''''''''''''''''''''''''''''''''''''''''''''
            'Correct the relative rotations due to
            'support movement
            For i = 1 To nseg
                'finding displacement
                Fire.ADefl(i) = -(Defln(i) - DefT * (i - 0.5) / nseg)
            Next i
            ''''''''''''''''''''''''''''''''''''''''''''''''
        End If


        ' NoSolution through HogFail alone does not stop a pass here.
        If SagFail = True Then Pass = False : msg = "Sag Failure"
        If SagFail = False Then Pass = True : msg = "Solution found"

        '********************************************************************

        'Now plot the new moment curve and reduced rotation curve
        Fires = 0
        ' Output points 1–5 sit at segments 1, 7, 13, 19 and 25 with the first forced to zero.
        ' Points 6–10 continue at 25, 31, 37, 43 and 49, and segment 49 is also written as zero
        ' for the far end.
        For Loc = 1 To 25 Step 6
            Fires = Fires + 1
            If Loc = 1 Then
                Fire.xi(Fires) = 0
                Fire.Mi(Fires) = 0
                Fire.di(Fires) = 0
            Else
                xl = Fire.FibreSpan * ((Loc - 0.5) / nseg)
                Fire.xi(Fires) = xl / 1000
                Fire.Mi(Fires) = Fire.Adj_mom(Loc) / 1000000
                Fire.di(Fires) = Fire.ADefl(Loc)
            End If
        Next Loc
        '
        'deflection at centre
        For i = 25 To nseg Step 6
            Fires = Fires + 1
            If i = 49 Then
                Fire.xi(Fires) = 0
                Fire.Mi(Fires) = 0
                Fire.di(Fires) = 0
            Else
                xl = Fire.FibreSpan * ((i - 0.5) / nseg)
                Fire.xi(Fires) = xl / 1000
                Fire.Mi(Fires) = Fire.Adj_mom(i) / 1000000
                Fire.di(Fires) = Fire.ADefl(i)
            End If
        Next i


        'Support reactions
        If numAD = 0 And numPtL = 0 Then
            ' Each end takes half the uniform load, plus any point and distributed load reactions
            ' from ReactA_Tot and ReactB_Tot.
            VL = Var_SI * Fire.FibreSpan / 2
            Fire.Ri(1) = VL / 1000
            Fire.Ri(3) = VL / 1000
        Else
            VL = Var_SI * Fire.FibreSpan / 2
            Fire.Ri(1) = (ReactA_Tot + VL) / 1000
            Fire.Ri(3) = (ReactB_Tot + VL) / 1000
        End If

        '******************************************************************************************************************
        'Calculate bond stress for each slice
        If Pass = True Then
            FForce_Max = 0
            For i = 1 To nseg
                xl = Fire.FibreSpan * ((i - 0.5) / nseg)
                ' Bond length is the distance to the nearer end.
                bond_len = MIN(xl, Fire.FibreSpan - xl)

                If bond_len <> 0 Then
                    Fire.FBond(i) = Fire.Force(i) * 1000 / ((Deck.Ap / Deck.t) * bond_len)
                Else
                    Fire.FBond(i) = 0
                End If

                If Fire.Force(i) > FForce_Max Then
                    FForce_Max = Fire.Force(i)
                    BLen_Max = bond_len
                    Bond_Stat = i
                End If

            Next i

            ' Largest sagging moment is searched from the left end to midspan only, since the
            ' loading is mirrored about it for a uniform load.
            Max_App_Mom = 0
            For j = 1 To segS
                'Determine maximum applied hogging moment of fibre beam
                If Fire.Adj_mom(j) < Max_App_Mom Then
                    Max_App_Mom = Fire.Adj_mom(j)
                    Max_Stat = j
                End If
            Next j
        End If
        '******************************************************************************************************************

        FibreMaxSupMom = Fire.Adj_mom(segS) / 1000000
        ' Max_Stat is set only inside the pass block, so a failed run reports it from the previous
        ' state.
        FibreMaxSpanLoc = Fire.FibreSpan * ((Max_Stat - 0.5) / nseg) / 1000
        FibreMaxSpanMom = (Fire.Adj_mom(Max_Stat) / 1000000)


    End Sub


    '****************************************************************************************************

    'Finding rotations of each segment, needed twice in Program
    Public Sub find_rots()

        ' Finds, for each segment, the curve points that bracket its adjusted moment, starting
        ' from rw_pos(1), and interpolates rotation, curvature, strain and deck force. It stops at
        ' the first segment it cannot bracket and sets NoSolution with HogFail or SagFail. When
        ' High_Rot is True the support segment is left for Support_moment to fill.
        Dim jprev As Single
        ' All three flags are cleared per call, so they describe only this set of moments.
        NoSolution = False
        HogFail = False
        SagFail = False
        Dim PhiE As Single, MomE As Single, eavE As Single, DS_E As Single
        Dim Pphi As Single, PMom As Single, Peav As Single, DS_P As Single
        Dim Php As Single, actM As Single
        Dim siChangeSteel As Boolean : siChangeSteel = False
        Dim jstart As Single
        Dim k As Single

        For k = 1 To nseg
            ' Adj_mom is held at 1e6 times the curve's moment units, hence the scaling before
            ' comparing.
            actM = Fire.Adj_mom(k) / 1000000
            jstart = rw_pos(1)
            ' A moment above the first positive curve point is sought upward through larger
            ' moments; any other moment is sought downward from there.
            If Mom_Res(rw_pos(1)) < actM Then

                'sagging
                Do While True
                    ' Running past the last point means the moment is larger than the curve can
                    ' give.
                    If jstart > DataPts Then
                        NoSolution = True                                   'if nothing is found EXIT
                        HogFail = True
                        Exit For
                    ElseIf siChangeSteel = False AndAlso Mom_Res(jstart) > actM Then
                        Exit Do
                    Else
                        jprev = jstart
                        jstart = jstart + 1
                    End If
                Loop
            Else
                'hogging
                Do While True
                    ' Downward the bracket is Mom_Res(jstart) < actM ≤ Mom_Res(jprev); reaching
                    ' point 1 first means no point lies below the moment.
                    If Mom_Res(jstart) < actM Then
                        Exit Do
                    ElseIf jstart = 1 Then
                        NoSolution = True                                   'if nothing is found EXIT
                        SagFail = True
                        Exit For
                    Else
                        jprev = jstart
                        jstart = jstart - 1
                    End If
                Loop
            End If

            If NoSolution = True Or SagFail = True Then Exit For
            'interpolate
            If siChangeSteel = False And k <> segS Then
                PhiE = Phi(jprev)                           'lower point
                MomE = Mom_Res(jprev)
                eavE = eav(jprev)

                DS_E = DeckForce(jprev)
                Pphi = Phi(jstart)                          'higher point
                PMom = Mom_Res(jstart)
                Peav = eav(jstart)
                DS_P = DeckForce(jstart)

                ' t = (actM − MomE)/(MomE − PMom) is minus the fraction of the way from jprev to
                ' jstart. For MomE 10, PMom 20 and actM 14, t = −0.4, so Php = PhiE + 0.4·(Pphi −
                ' PhiE) and the moment returns 14.
                Php = PhiE - ((Pphi - PhiE) * ((actM - MomE) / (MomE - PMom)))
                Fire.Moment(k) = MomE - ((PMom - MomE) * ((actM - MomE) / (MomE - PMom)))
                Fire.Rotation(k) = Php
                Fire.eavv(k) = eavE - ((Peav - eavE) * (actM - MomE) / (MomE - PMom))
                Fire.curv(k) = Php * Fire.FibreSpan / nseg
                Fire.Force(k) = DS_E - ((DS_P - DS_E) * ((actM - MomE) / (MomE - PMom)))
            End If

            ' In load mode the support segment is interpolated like the rest. In curvature mode it
            ' keeps the values Support_moment set from FindPhi.
            If High_Rot = False And k = segS Then

                PhiE = Phi(jprev)                           'lower point
                MomE = Mom_Res(jprev)
                eavE = eav(jprev)

                DS_E = DeckForce(jprev)
                Pphi = Phi(jstart)                          'higher point
                PMom = Mom_Res(jstart)
                Peav = eav(jstart)
                DS_P = DeckForce(jstart)
                Fire.Moment(k) = MomE - ((PMom - MomE) * ((actM - MomE) / (MomE - PMom)))
                Php = PhiE - ((Pphi - PhiE) * ((actM - MomE) / (MomE - PMom)))
                Fire.Rotation(k) = Php
                Fire.eavv(k) = eavE - ((Peav - eavE) * (actM - MomE) / (MomE - PMom))
                Fire.curv(k) = Php * Fire.FibreSpan / nseg
                Fire.Force(k) = DS_E - ((DS_P - DS_E) * ((actM - MomE) / (MomE - PMom)))
            End If
            siChangeSteel = False


        Next k

    End Sub
End Module
