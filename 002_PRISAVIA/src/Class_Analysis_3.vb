''' <summary>
''' Analyses a beam with supports at 0, L and 2L, carrying uniform load w1 on the first span and w2
''' on the second, and finds the three support reactions, slopes, peak moments, peak values of def
''' and the shears at the middle support. Each span uses stiffness EIs from its outer end to its
''' zero-moment point and EIh from there to the middle support. Callers set the inp_ properties,
''' call solver, then read the res_ properties. solver fills the fields directly or through solver2,
''' then samples def and the moment along both spans. Init zeroes loads, stiffnesses and results but
''' leaves m_SPAN, m_noruns and the pri_ fields unchanged. The pri_ fields and noruns are only
''' stored and returned here.
''' </summary>
Public Class Class_Analysis_3

    Dim m_w1 As Double
    Dim m_w2 As Double
    Dim m_EIs As Double
    Dim m_EIh As Double
    ''' <summary>
    ''' Reactions at x = 0, L and 2L. Only solver and solver2 write these fields and the slopes
    ''' below.
    ''' </summary>
    Dim m_Ra, m_Rc, m_Re As Double
    Dim m_ta, m_tc, m_te As Double
    ''' <summary>
    ''' Largest negative moment magnitude and largest positive moment, each searched over both spans
    ''' rather than one span each.
    ''' </summary>
    Dim m_Msmax, m_Mhmax As Double
    ''' <summary>
    ''' Signed values of def with the largest magnitude on the first and second span. These are def
    ''' outputs, not positions.
    ''' </summary>
    Dim m_d1, m_d2 As Double
    ''' <summary>
    ''' Shear just left and just right of the middle support.
    ''' </summary>
    Dim m_S1, m_S2 As Double
    ''' <summary>
    ''' These four limits are stored and returned only; solver never reads them.
    ''' </summary>
    Dim m_MAX_SHEAR As Double
    Dim m_MAX_MOMENT As Double
    Dim m_MAX_REACTION As Double
    Dim m_MAX_DEFLECTION As Double
    Public m_noruns As Integer
    Dim m_SPAN As Double

    WriteOnly Property inp_SPAN() As Double
        Set(ByVal value As Double)
            m_SPAN = value
        End Set
    End Property

    WriteOnly Property inp_w1() As Double
        Set(ByVal value As Double)
            m_w1 = value
        End Set
    End Property
    WriteOnly Property inp_w2() As Double
        Set(ByVal value As Double)
            m_w2 = value
        End Set
    End Property
    WriteOnly Property inp_EIs() As Double
        Set(ByVal value As Double)
            m_EIs = value
        End Set
    End Property
    WriteOnly Property inp_EIh() As Double
        Set(ByVal value As Double)
            m_EIh = value
        End Set
    End Property
    ReadOnly Property res_R_a() As Double
        Get
            res_R_a = m_Ra
        End Get
    End Property
    ReadOnly Property res_R_c() As Double
        Get
            res_R_c = m_Rc
        End Get
    End Property
    ReadOnly Property res_R_e() As Double
        Get
            res_R_e = m_Re
        End Get
    End Property
    ReadOnly Property res_t_a() As Double
        Get
            res_t_a = m_ta
        End Get
    End Property
    ReadOnly Property res_t_c() As Double
        Get
            res_t_c = m_tc
        End Get
    End Property
    ReadOnly Property res_t_e() As Double
        Get
            res_t_e = m_te
        End Get
    End Property
    ReadOnly Property res_Msmax() As Double
        Get
            res_Msmax = m_Msmax
        End Get
    End Property
    ReadOnly Property res_Mhmax() As Double
        Get
            res_Mhmax = m_Mhmax
        End Get
    End Property
    ReadOnly Property res_d1() As Double
        Get
            res_d1 = m_d1
        End Get
    End Property
    ReadOnly Property res_d2() As Double
        Get
            res_d2 = m_d2
        End Get
    End Property
    ReadOnly Property res_S1() As Double
        Get
            res_S1 = m_S1
        End Get
    End Property
    ReadOnly Property res_S2() As Double
        Get
            res_S2 = m_S2
        End Get
    End Property
    Property pri_MAX_SHEAR() As Double
        Get
            pri_MAX_SHEAR = m_MAX_SHEAR
        End Get
        Set(ByVal value As Double)
            m_MAX_SHEAR = value
        End Set
    End Property
    Property pri_MAX_MOMENT() As Double
        Get
            pri_MAX_MOMENT = m_MAX_MOMENT
        End Get
        Set(ByVal value As Double)
            m_MAX_MOMENT = value
        End Set
    End Property
    Property pri_MAX_REACTION() As Double
        Get
            pri_MAX_REACTION = m_MAX_REACTION
        End Get
        Set(ByVal value As Double)
            m_MAX_REACTION = value
        End Set
    End Property
    Property pri_MAX_DEFLECTION() As Double
        Get
            pri_MAX_DEFLECTION = m_MAX_DEFLECTION
        End Get
        Set(ByVal value As Double)
            m_MAX_DEFLECTION = value
        End Set
    End Property
    ''' <summary>
    ''' The backing field is an Integer, so a fractional value is rounded when it is assigned.
    ''' </summary>
    Property noruns() As Double
        Get
            noruns = m_noruns
        End Get
        Set(ByVal value As Double)
            m_noruns = value
        End Set
    End Property

    '************'
    'Subroutines
    '************'

    '   SOLVER: No data input
    Sub solver()
        Dim numx As Integer
        Dim x As Double
        '       Solve Eq'n
        '           SOLVER Variables
        Dim Mx, d3, Mtemp, w1w2 As Double
        'Inputs
        Dim L, w1, w2 As Double
        Dim EIh, EIs As Double
        Dim Ra, Rc, Re As Double
        Dim ta, tc, te As Double
        Dim a As Double

        'Capture Initial Inputs Only
        L = m_SPAN
        w1 = m_w1
        w2 = m_w2
        EIs = m_EIs
        EIh = m_EIh

        '       Solve for End Reactions or R_a or R_e and the slopes

        If w2 <= 0 Then

            ' With no load on the second span, solver2 gives all six values.
            solver2(Ra, Rc, Re, ta, tc, te)

        Else

            ' The root search runs on this load ratio, and the first-span distance a is scaled
            ' from x by it.
            w1w2 = w2 / w1
            'assume R_e = 0, determine x
            x = 0
            ' x is the distance from the middle support back to the second span's zero-moment
            ' point, since 2Re/w2 = L - x. If d3 is already non-positive here, the loop is skipped
            ' and x stays 0.
            d3 = (1 + w1w2 ^ 3) / 24 * (1 / EIs - 1 / EIh) * x ^ 4 - (1 + w1w2 ^ 2) * L / 6 * (1 / EIs - 1 / EIh) * x ^ 3 + (1 + w1w2) * L ^ 2 / 4 * (1 / EIs - 1 / EIh) * x ^ 2 - L ^ 3 * x / (3 * EIs) + (1 + 1 / w1w2) * L ^ 4 / (24 * EIs)

            ' Steps x by 0.0001 until d3 drops to zero or below, so x is the first grid point at
            ' or past the root.
            Do While d3 > 0
                x = x + 0.0001
                d3 = (1 + w1w2 ^ 3) / 24 * (1 / EIs - 1 / EIh) * x ^ 4 - (1 + w1w2 ^ 2) * L / 6 * (1 / EIs - 1 / EIh) * x ^ 3 + (1 + w1w2) * L ^ 2 / 4 * (1 / EIs - 1 / EIh) * x ^ 2 - L ^ 3 * x / (3 * EIs) + (1 + 1 / w1w2) * L ^ 4 / (24 * EIs)

            Loop

            ' Example: w1 = 4, w2 = 2, L = 10, x = 3 gives a = 1.5, Re = 7, Ra = 17 and Rc = 60 -
            ' 17 - 7 = 36. Rc comes from vertical equilibrium with the total load 40 + 20.
            a = x * w1w2
            Re = w2 / 2 * (L - x)
            Ra = w1 / 2 * (L - a)
            Rc = L * w1 + L * w2 - Ra - Re
            tc = w1 / L * ((L - a) ^ 4 / (24 * EIs) - (L - a) ^ 2 * a ^ 2 / (4 * EIh) - (L - a) * a ^ 3 / (3 * EIh) - a ^ 4 / (8 * EIh))
            ' 2Ra/w1 and 2Re/w2 are the zero-moment points that def also uses to switch between
            ' EIs and EIh.
            ta = w1 * (2 * Ra / w1) ^ 3 / (24 * EIs) - w1 * (L - 2 * Ra / w1) ^ 3 / (6 * EIh) - Ra * (L - 2 * Ra / w1) ^ 2 / (2 * EIh) - tc
            te = w2 * (2 * Re / w2) ^ 3 / (24 * EIs) - w2 * (L - 2 * Re / w2) ^ 3 / (6 * EIh) - Re * (L - 2 * Re / w2) ^ 2 / (2 * EIh) + tc
            m_Ra = Ra
            m_Rc = Rc
            m_Re = Re
            m_ta = ta
            m_tc = tc
            m_te = te
            x = 2 * L - 2 * Re / w2
            ' Re turns negative once x passes L. For example, L = 10 and x = 11 gives 2Re/w2 = -1,
            ' and solver2 then overwrites all six locals and fields.
            If (2 * Re / w2) < 0 Then
                solver2(Ra, Rc, Re, ta, tc, te)
            End If
        End If

        '       Determine Maximum Moment in Span and Find "x values" of Max Moment and Shear
        Dim MTot, x_m, x_p, MBot, MTop As Double
        ' Because MBot and MTop start at zero, MBot never rises above 0 and MTop never drops below
        ' 0, so both stored maxima are non-negative.
        x_m = 0
        x_p = 0
        MBot = 0
        MTop = 0

        'determine max moment in soil span and x distance
        For numx = 0 To 100
            ' 101 evenly spaced points from 0 to L. The second loop samples x = L again and
            ' continues to 2L.
            d3 = numx * L / 100
            Mx = def(d3, L, w1, w2, EIs, EIh, Ra, Rc, Re, ta, tc, te)
            ' Moment at d3 with the Ra term negative and the load term positive. It returns to
            ' zero at d3 = 2Ra/w1.
            Mtemp = -Ra * d3 + w1 * d3 ^ 2 / 2
            If Math.Abs(Mx) > Math.Abs(x_m) Then x_m = Mx
            If Mtemp < MBot Then MBot = Mtemp
            If Mtemp > MTop Then MTop = Mtemp
        Next

        'determine max moment in hard span and x distance
        For numx = 100 To 200
            d3 = numx * L / 100
            Mx = def(d3, L, w1, w2, EIs, EIh, Ra, Rc, Re, ta, tc, te)
            ' Past L the middle reaction Rc acts. The w1 term over the full length, less w1 beyond
            ' L, plus w2 beyond L, switches the load to w2.
            Mtemp = -Ra * d3 + w1 * d3 ^ 2 / 2 - Rc * (d3 - L) - w1 * (d3 - L) ^ 2 / 2 + w2 * (d3 - L) ^ 2 / 2
            If Math.Abs(Mx) > Math.Abs(x_p) Then x_p = Mx
            If Mtemp < MBot Then MBot = Mtemp
            If Mtemp > MTop Then MTop = Mtemp
        Next

        ' Negated so that the largest negative moment is reported as a positive magnitude.
        m_Msmax = -MBot
        m_Mhmax = MTop
        m_d1 = x_m
        m_d2 = x_p
        'determine max shear

        'note max shear occurs at interface
        'note max shear occurs at inflection points
        Dim S1, S2, Pd As Double
        ' Load w1*L less Ra. With w1 = 4, L = 10 and Ra = 17 this gives 23, and Rc = 36 then gives
        ' S2 = 13.
        S1 = -Ra + w1 * L
        S2 = (S1 - Rc) * -1
        m_S1 = S1
        m_S2 = S2
        Pd = S1
        If S1 < S2 Then Pd = S2

    End Sub

    '************'
    'Subroutines
    '************'

    '   SOLVER2: Solve for the end reactions and moment diagrams when no surcharge
    Private Sub solver2(ByRef Ra, ByRef Rc, ByRef Re, ByRef ta, ByRef tc, ByRef te)
        ' In this routine c holds EIs and b holds EIh.
        Dim a, b, c As Double
        Dim L, w1, w2 As Double
        Dim d3_a As Double
        L = m_SPAN
        w1 = m_w1
        w2 = m_w2
        c = m_EIs
        b = m_EIh
        a = 0
        ' Same kind of march as in solver, but only w1 multiplies the terms in a, while w2 adds a
        ' constant term.
        d3_a = (w1 / 24) * (1 / c - 1 / b) * a ^ 4 - (w1 * L / 6) * (1 / c - 1 / b) * a ^ 3 + (w1 * L ^ 2) / 4 * (1 / c - 1 / b) * a ^ 2 - (w1 * L ^ 3 * a) / 6 * (1 / c + 1 / b) + (w1 * L ^ 4) / (24 * c) + (w2 * L ^ 4) / (24 * b)

        ' Stops at the first 0.0001 step where d3_a is zero or below. A start value already at or
        ' below zero leaves a at 0.
        Do While d3_a > 0
            a = a + 0.0001
            d3_a = (w1 / 24) * (1 / c - 1 / b) * a ^ 4 - (w1 * L / 6) * (1 / c - 1 / b) * a ^ 3 + (w1 * L ^ 2) / 4 * (1 / c - 1 / b) * a ^ 2 - (w1 * L ^ 3 * a) / 6 * (1 / c + 1 / b) + (w1 * L ^ 4) / (24 * c) + (w2 * L ^ 4) / (24 * b)
        Loop

        ' Ra makes 2Ra/w1 = L - a, so a is the distance from the middle support back to the first
        ' span's zero-moment point.
        Re = w2 * L / 2 - w1 * a / 2
        Ra = w1 / 2 * (L - a)
        Rc = L * w1 + L * w2 - Ra - Re
        tc = w2 * L ^ 3 / (8 * b) - Re * L ^ 2 / (3 * b)
        ta = w1 * (2 * Ra / w1) ^ 3 / (24 * c) - w1 * (L - 2 * Ra / w1) ^ 3 / (6 * b) - Ra * (L - 2 * Ra / w1) ^ 2 / (2 * b) - tc

        ' te is set to zero here rather than derived.
        te = 0

        ' Results reach the caller's locals through ByRef, which solver then passes to def, and
        ' they are also written to the fields behind res_.
        m_Ra = Ra
        m_Rc = Rc
        m_Re = Re
        m_ta = ta
        m_tc = tc
        m_te = te
    End Sub

    ''' <summary>
    ''' Piecewise quartic over 0 to 2L, split at x1, L and x2. The left part is built from ta and
    ''' tc, and the right part from tc and te.
    ''' </summary>
    Private Function def(ByVal x As Double, ByVal L As Double, ByVal w1 As Double, ByVal w2 As Double, ByVal EIs As Double, ByVal EIh As Double, ByVal Ra As Double, ByVal Rc As Double, ByVal Re As Double, ByVal ta As Double, ByVal tc As Double, ByVal te As Double)
        Dim x1 As Double
        Dim x2 As Double
        Dim MNeg

        ' Example: Ra = 17 and w1 = 4 give x1 = 8.5, so with L = 10 the range 8.5 to 10 uses EIh.
        x1 = 2 * Ra / w1

        If w2 > 0 Then
            x2 = 2 * L - 2 * Re / w2
            MNeg = Re
        Else
            ' With w2 <= 0, x2 is fixed at 2L, so the whole second span falls in the EIh segment
            ' and Re enters with its sign flipped.
            x2 = 2 * L
            MNeg = -Re
        End If
        If x <= x1 Then
            def = Ra * x ^ 3 / (6 * EIs) - w1 * x ^ 4 / (24 * EIs) - (ta + w1 * x1 ^ 3 / (24 * EIs)) * x
        ElseIf x <= L Then
            def = (Ra + w1 * (L - x1)) * (L - x) ^ 3 / (6 * EIh) - w1 * (L - x) ^ 4 / (24 * EIh) - (Ra * (L - x1) + w1 * (L - x1) ^ 2 / 2) * (L - x) ^ 2 / (2 * EIh) - tc * (L - x)
        ElseIf x <= x2 Then
            def = (MNeg + w2 * (x2 - L)) * (x - L) ^ 3 / (6 * EIh) - w2 * (x - L) ^ 4 / (24 * EIh) - ((MNeg * (x2 - L) + w2 * (x2 - L) ^ 2 / 2) * (x - L) ^ 2) / (2 * EIh) + tc * (x - L)
        Else
            ' Beyond x2 the segment is measured back from 2L with EIs, mirroring the first
            ' segment.
            def = Re * (2 * L - x) ^ 3 / (6 * EIs) - w2 * (2 * L - x) ^ 4 / (24 * EIs) - (te + w2 * (2 * L - x2) ^ 3 / (24 * EIs)) * (2 * L - x)
        End If
    End Function

    '************'
    'Functions
    '************'

    '   Init: Initializes the Class.

    Function Init() As Boolean
        ' Always returns True.
        m_w1 = 0
        m_w2 = 0
        m_EIs = 0
        m_EIh = 0
        m_Ra = 0
        m_Rc = 0
        m_Re = 0
        m_ta = 0
        m_tc = 0
        m_te = 0
        m_Msmax = 0
        m_Mhmax = 0
        m_d1 = 0
        m_d2 = 0
        m_S1 = 0
        m_S2 = 0
        Return True
    End Function


End Class
