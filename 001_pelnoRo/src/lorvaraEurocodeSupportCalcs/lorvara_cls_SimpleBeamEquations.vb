Namespace lorvaraEurocodeSupportCalcs
Public Class lorvara_cls_SimpleBeamEquations

    ''' <summary>
    ''' Construction stage of an unpropped simply supported deck span (leff in m, E in N/m², I in
    ''' m⁴, loads in N/m). The working-area load Qk1a lies over c = min(3, leff): centred at
    ''' mid-span for arrangement 1, from the left support for arrangement 2. The other loads cover
    ''' the whole span. defC (m) is the unfactored deflection under Gk1a_sup + Qk1c. nospans is
    ''' not used.
    ''' </summary>
    Public Sub calcForces_comdek_unpropped_simply_supported_span(ByVal leff As Double, ByVal nospans As Integer, _
        ByVal E As Double, ByVal I As Double, ByVal gamma_G As Double, ByVal gamma_Q As Double, _
        ByVal Gk1a_sup As Double, ByVal Qk1a As Double, ByVal Qk1b As Double, ByVal Qk1c As Double, _
        ByRef Map_ss1 As Double, ByRef Map_ss2 As Double, ByRef RLP_ss1 As Double, ByRef RLP_ss2 As Double, _
        ByRef defC As Double)

        Dim L As Double = leff
        Dim c As Double = Math.Min(3, L)
        Dim w As Double = gamma_G * Gk1a_sup + gamma_Q * (Qk1b + Qk1c)
        Dim q As Double = gamma_Q * Qk1a

        Map_ss1 = w * L ^ 2 / 8 + q * c * (2 * L - c) / 8
        RLP_ss1 = w * L / 2 + q * c / 2

        RLP_ss2 = w * L / 2 + q * c * (L - c / 2) / L
        ' Zero-shear point: beyond the patch if the shear is still positive at its end.
        Dim xs As Double
        If RLP_ss2 - (w + q) * c > 0 Then
            xs = (RLP_ss2 - q * c) / w
        ElseIf w + q > 0 Then
            xs = RLP_ss2 / (w + q)
        End If
        Dim lp As Double = Math.Min(xs, c)
        Map_ss2 = RLP_ss2 * xs - w * xs ^ 2 / 2 - q * lp * (xs - lp / 2)

        defC = 5 * (Gk1a_sup + Qk1c) * L ^ 4 / (384 * E * I)
    End Sub

End Class
End Namespace
