Namespace lorvaraEurocodeSupportCalcs
''' <summary>
''' Iterative elastic method for a deck continuous over up to three spans (a span may be 0),
''' under span UDLs and one patch load. EIsag is used where the moment sags and a hogging EI,
''' reduced by the coexisting support shear, where it hogs. Output arrays have 1502 entries:
''' 0 and 1501 lie just outside the end supports, and span k holds 500 points at 1+500(k-1).
''' Moments are hogging positive, shear is d(M)/dx, and deflection (m) is upward positive.
''' </summary>
Public Class lorvara_IEM_method

    Public Property EIhog_k As Double
    Public Property EIhog_m As Double
    Public Property EIhog_noshear As Double
    Public Property EIsag As Double
    Public Property FvRd As Double

    Private Const NPS As Integer = 500
    Private Const NREF As Integer = 10
    Private m_spans(2) As Double

    Public Sub main(ByVal span1 As Double, ByVal span2 As Double, ByVal span3 As Double, _
                    ByVal load1 As Double, ByVal load2 As Double, ByVal load3 As Double, _
                    ByVal patchload As Double, ByVal patchstart As Double, ByVal patchend As Double, _
                    ByRef Xind() As Double, ByRef Vi_1() As Double, ByRef SBMsag() As Double)

        Dim L() As Double = {span1, span2, span3}
        Dim w() As Double = {load1, load2, load3}
        m_spans = L
        Dim Ltot As Double = span1 + span2 + span3
        Dim pa As Double = Math.Max(0, Math.Min(patchstart, Ltot))
        Dim pb As Double = Math.Max(0, Math.Min(patchend, Ltot))
        If patchload = 0 Or pb <= pa Then patchload = 0
        Dim nint As Integer = (NPS - 1) * NREF

        ' Simply supported moment (sagging +) and shear (+ at the left end) of each span.
        Dim M0(2)(), V0(2)(), EI(2)() As Double
        Dim x0 As Double = 0
        For k As Integer = 0 To 2
            If L(k) > 0 Then
                Dim qa As Double = Math.Max(pa, x0) - x0
                Dim qb As Double = Math.Min(pb, x0 + L(k)) - x0
                Dim q As Double = IIf(patchload <> 0 And qb > qa, patchload, 0)
                Dim R As Double = w(k) * L(k) / 2 + q * (qb - qa) * (L(k) - (qa + qb) / 2) / L(k)
                ReDim M0(k)(nint), V0(k)(nint), EI(k)(nint)
                For i As Integer = 0 To nint
                    Dim x As Double = L(k) * i / nint
                    Dim lp As Double = Math.Min(Math.Max(x - qa, 0), Math.Max(qb - qa, 0))
                    M0(k)(i) = R * x - w(k) * x * x / 2 - q * lp * (x - qa - lp / 2)
                    V0(k)(i) = R - w(k) * x - q * lp
                    EI(k)(i) = EIsag
                Next
            End If
            x0 = x0 + L(k)
        Next

        ' Support moments: Ms(k) is the hogging moment at the left support of span k. Only
        ' supports 1 and 2 between two spans of non-zero length are unknown.
        Dim Ms(3) As Double
        Dim unk As New List(Of Integer)
        For s As Integer = 1 To 2
            If L(s - 1) > 0 And L(s) > 0 Then unk.Add(s)
        Next
        Dim prev() As Double = Nothing
        For pass As Integer = 1 To 200
            ' Flexibility method: F.M = D over the unit hogging diagrams of the unknown supports.
            Dim n As Integer = unk.Count
            Dim F(1, 1), D(1) As Double
            For k As Integer = 0 To 2
                If L(k) > 0 And n > 0 Then
                    Dim h As Double = L(k) / nint
                    For i As Integer = 0 To nint
                        Dim wg As Double = h * IIf(i = 0 Or i = nint, 0.5, 1.0) / EI(k)(i)
                        Dim xi As Double = i / nint
                        For p As Integer = 0 To n - 1
                            Dim mp As Double = unitM(unk(p), k, xi)
                            If mp <> 0 Then
                                D(p) = D(p) + wg * M0(k)(i) * mp
                                For t As Integer = 0 To n - 1
                                    F(p, t) = F(p, t) + wg * mp * unitM(unk(t), k, xi)
                                Next
                            End If
                        Next
                    Next
                End If
            Next
            If n = 1 Then
                Ms(unk(0)) = D(0) / F(0, 0)
            ElseIf n = 2 Then
                Dim det As Double = F(0, 0) * F(1, 1) - F(0, 1) * F(1, 0)
                Ms(unk(0)) = (D(0) * F(1, 1) - F(0, 1) * D(1)) / det
                Ms(unk(1)) = (F(0, 0) * D(1) - F(1, 0) * D(0)) / det
            End If

            ' Hogging EI at each unknown support, reduced by the larger shear beside it, with the
            ' same formula and floor as calcDoubleEqual_iterative.
            Dim EIh(3) As Double
            For Each s As Integer In unk
                Dim Vs As Double = Math.Max(Math.Abs(Vh(V0(s - 1)(nint), Ms(s - 1), Ms(s), L(s - 1))), _
                                            Math.Abs(Vh(V0(s)(0), Ms(s), Ms(s + 1), L(s))))
                Dim factor As Double = EIhog_k
                If FvRd > 0 Then factor = factor + EIhog_m * Vs / FvRd
                EIh(s) = EIhog_noshear * Math.Max(factor, 0.001)
            Next
            For k As Integer = 0 To 2
                If L(k) > 0 Then
                    Dim sl As Boolean = unk.Contains(k)
                    Dim sr As Boolean = unk.Contains(k + 1)
                    For i As Integer = 0 To nint
                        Dim s As Integer = -1
                        If sl And sr Then
                            s = IIf(i * 2 <= nint, k, k + 1)
                        ElseIf sl Then
                            s = k
                        ElseIf sr Then
                            s = k + 1
                        End If
                        If s >= 0 And Mh(M0(k)(i), Ms(k), Ms(k + 1), i / nint) > 0 Then
                            EI(k)(i) = EIh(s)
                        Else
                            EI(k)(i) = EIsag
                        End If
                    Next
                End If
            Next

            Dim cur() As Double = {Ms(1), Ms(2)}
            If Not prev Is Nothing Then
                If Math.Abs(cur(0) - prev(0)) <= 0.000000001 * Math.Max(1, Math.Abs(cur(0))) And _
                   Math.Abs(cur(1) - prev(1)) <= 0.000000001 * Math.Max(1, Math.Abs(cur(1))) Then Exit For
            End If
            prev = cur
        Next

        ' Deflection per span from y'' = -M/EI with y = 0 at both supports, then sampling.
        ReDim Xind(3 * NPS + 1), Vi_1(3 * NPS + 1), SBMsag(3 * NPS + 1)
        For k As Integer = 0 To 2
            If L(k) > 0 Then
                Dim h As Double = L(k) / nint
                Dim y(nint) As Double
                Dim th As Double = 0
                Dim kapPrev As Double = -Mh(M0(k)(0), Ms(k), Ms(k + 1), 0) / EI(k)(0)
                For i As Integer = 1 To nint
                    Dim kap As Double = -Mh(M0(k)(i), Ms(k), Ms(k + 1), i / nint) / EI(k)(i)
                    Dim thNew As Double = th + h * (kapPrev + kap) / 2
                    y(i) = y(i - 1) + h * (th + thNew) / 2
                    th = thNew
                    kapPrev = kap
                Next
                For j As Integer = 0 To NPS - 1
                    Dim i As Integer = j * NREF
                    Dim idx As Integer = 1 + k * NPS + j
                    SBMsag(idx) = Mh(M0(k)(i), Ms(k), Ms(k + 1), i / nint)
                    Vi_1(idx) = Vh(V0(k)(i), Ms(k), Ms(k + 1), L(k))
                    Xind(idx) = y(i) - y(nint) * i / nint
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Distance of an output index from the left end of span 1 in the spans of the latest main;
    ''' NaN outside 0 to 1501.
    ''' </summary>
    Public Function get_coordinate_at_indx_position(ByVal indx As Integer) As Double
        If indx < 0 Or indx > 3 * NPS + 1 Then Return Double.NaN
        If indx = 0 Then Return 0
        If indx = 3 * NPS + 1 Then Return m_spans(0) + m_spans(1) + m_spans(2)
        Dim k As Integer = (indx - 1) \ NPS
        Dim x As Double = m_spans(k) * ((indx - 1) Mod NPS) / (NPS - 1)
        For i As Integer = 0 To k - 1
            x = x + m_spans(i)
        Next
        Return x
    End Function

    ' Hogging-positive moment in a span at relative position xi.
    Private Function Mh(ByVal M0 As Double, ByVal Mleft As Double, ByVal Mright As Double, ByVal xi As Double) As Double
        Return -M0 + Mleft * (1 - xi) + Mright * xi
    End Function

    ' Shear (the slope of the hogging-positive moment) in a span of length L.
    Private Function Vh(ByVal V0 As Double, ByVal Mleft As Double, ByVal Mright As Double, ByVal L As Double) As Double
        Return -V0 + (Mright - Mleft) / L
    End Function

    ' Unit hogging diagram of support s over span k at relative position xi.
    Private Function unitM(ByVal s As Integer, ByVal k As Integer, ByVal xi As Double) As Double
        If s = k Then Return 1 - xi
        If s = k + 1 Then Return xi
        Return 0
    End Function

End Class
End Namespace
