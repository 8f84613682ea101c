Namespace lorvaraEurocodeSupportCalcs
Public Class lorvara_cls_Beam_Analyse_PL

    ' Simply supported beam, pinned at x = 0 and x = span, with constant EI, under point loads
    ' at the given nodes. Units follow the caller: m, kN, kN/m^2 and m^4, so M is in kNm, V in kN
    ' and the deflection in m. Results are aligned index by index with node_coordinates.
    Public Property span As Double
    Public Property node_coordinates As ArrayList
    Public Property node_forces As ArrayList
    Public Property Imajor As Double
    Public Property YoungMod As Double

    Private m_M As ArrayList
    Private m_V As ArrayList
    Private m_defl As ArrayList
    Private m_area As Double

    Public ReadOnly Property results_M() As ArrayList
        Get
            Return m_M
        End Get
    End Property
    Public ReadOnly Property results_V() As ArrayList
        Get
            Return m_V
        End Get
    End Property
    Public ReadOnly Property results_deflection() As ArrayList
        Get
            Return m_defl
        End Get
    End Property
    Public ReadOnly Property results_shear_diagram_area() As Double
        Get
            Return m_area
        End Get
    End Property

    Public Sub runBeamAnalysis()
        Dim n As Integer = node_coordinates.Count
        If n <> node_forces.Count Or span <= 0 Then
            Throw New ArgumentException("node_coordinates and node_forces must have the same count, and span must be positive")
        End If
        Dim L As Double = span
        Dim EI As Double = YoungMod * Imajor
        Dim x(n - 1), P(n - 1), Vr(n - 1) As Double
        Dim Ra As Double = 0
        For i As Integer = 0 To n - 1
            x(i) = CDbl(node_coordinates(i))
            P(i) = CDbl(node_forces(i))
            Ra = Ra + P(i) * (L - x(i)) / L
        Next

        m_M = New ArrayList
        m_V = New ArrayList
        m_defl = New ArrayList
        Dim Vcum As Double = Ra
        For i As Integer = 0 To n - 1
            ' Moment is sagging positive; shear is the mean of the shear just left and just right
            ' of node i, the exact UDL shear at an element centroid.
            Dim M As Double = Ra * x(i)
            Dim d As Double = 0.0
            For j As Integer = 0 To n - 1
                If x(j) < x(i) Then M = M - P(j) * (x(i) - x(j))
                If EI > 0 And x(j) > 0 And x(j) < L Then
                    Dim a As Double = x(j)
                    Dim b As Double = L - a
                    If x(i) <= a Then
                        d = d + P(j) * b * x(i) * (L ^ 2 - b ^ 2 - x(i) ^ 2) / (6 * L * EI)
                    Else
                        d = d + P(j) * a * (L - x(i)) * (2 * L * x(i) - x(i) ^ 2 - a ^ 2) / (6 * L * EI)
                    End If
                End If
            Next
            Vcum = Vcum - P(i)
            Vr(i) = Vcum
            m_M.Add(M)
            m_V.Add(Vcum + P(i) / 2)
            m_defl.Add(d)
        Next

        ' Area of the shear diagram from the left support to the point of zero shear, worked
        ' from the shear just right of each node.
        m_area = 0
        For i As Integer = 0 To n - 2
            m_area = m_area + Math.Max(Vr(i), 0.0) * (x(i + 1) - x(i))
        Next
    End Sub

End Class
End Namespace
