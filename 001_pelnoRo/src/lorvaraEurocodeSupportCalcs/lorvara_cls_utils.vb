' Supplies numeric helpers to the calculation code. It does linear interpolation over paired
' lookup arrays, and picks the minimum or maximum of three or five values while reporting which
' argument won. It also finds the minimum or maximum of an ArrayList or of a whole or partial
' Double array. The class holds no fields, so calls can come in any order. Results come back as
' return values or through ByRef arguments: X for interpolation, and indx for the 1-based position
' of the chosen value.
Namespace lorvaraEurocodeSupportCalcs
Public Class lorvara_cls_utils

    ''' <summary>
    ''' Finds the neighbouring LHS pair that brackets LHS_key and maps the key's position between
    ''' them onto the matching tBody entries. For example, LHS {0, 10, 20} with tBody {1, 3, 7} and
    ''' key 15 matches at i = 2, giving 3 + (15 - 10) * (7 - 3) / (20 - 10) = 5. Both arrays are
    ''' read at the same indices, so tBody needs at least as many entries as LHS.
    ''' </summary>
    Sub SimpleInterpolation(ByVal LHS_key As Double, ByVal LHS As Double(), ByVal tBody As Double(), ByRef X As Double)
        '         This procedure will use simple interpolation to give you a value for 'X' based on the GIVEN values within the LHS and tBody Ranges
        '         and the GIVEN values within the LHS_key variable.
        '
        '         The LHS and tBody variables include values of a specific slab lorvara_HOLORIB_1mm running
        '                 down their columns.
        '
        '         The LHS_key variable is a single value intended to be cross checked against the Values
        '                 in one of the LHS variable. This can either be a text string or a numerical value.

        Dim i As Integer
        Dim x1, x2, y1, y2, x3 As Double
        ' Every pair is tested and a later match overwrites an earlier one; a key equal to an
        ' inner breakpoint matches two pairs, and both give that breakpoint's tBody value.
        For i = 1 To LHS.Length - 1

            If LHS_key >= LHS(i - 1) And LHS_key <= LHS(i) Then

                x1 = tBody(i - 1)
                x2 = tBody(i)
                y1 = LHS(i - 1)
                y2 = LHS(i)
                x3 = LHS_key

                X = x1 + (x3 - y1) * (x2 - x1) / (y2 - y1)

            End If
        Next
        ' There is no extrapolation: a key below the smaller of the first and last LHS values
        ' returns tBody(0), and a key above the larger returns the last tBody entry.
        If LHS_key < Math.Min(LHS(0), LHS(LHS.Length - 1)) Then
            X = tBody(0)
        ElseIf LHS_key > Math.Max(LHS(0), LHS(LHS.Length - 1)) Then
            X = tBody(LHS.Length - 1)
        End If
    End Sub
    ''' <summary>
    ''' Same interpolation and clamping as the Double overload, for tables held as Object arrays;
    ''' every element goes through CDbl, so each must be convertible to a number.
    ''' </summary>
    Sub SimpleInterpolation(ByVal LHS_key As Double, ByVal LHS As Object(), ByVal tBody As Object(), ByRef X As Double)
        '         This procedure will use simple interpolation to give you a value for 'X' based on the GIVEN values within the LHS and tBody Ranges
        '         and the GIVEN values within the LHS_key variable.
        '
        '         The LHS and tBody variables include values of a specific slab lorvara_HOLORIB_1mm running
        '                 down their columns.
        '
        '         The LHS_key variable is a single value intended to be cross checked against the Values
        '                 in one of the LHS variable. This can either be a text string or a numerical value.

        Dim i As Integer
        Dim x1, x2, y1, y2, x3 As Double
        For i = 1 To LHS.Length - 1

            If LHS_key >= CDbl(LHS(i - 1)) And LHS_key <= CDbl(LHS(i)) Then

                x1 = CDbl(tBody(i - 1))
                x2 = CDbl(tBody(i))
                y1 = CDbl(LHS(i - 1))
                y2 = CDbl(LHS(i))
                x3 = LHS_key

                X = x1 + (x3 - y1) * (x2 - x1) / (y2 - y1)

            End If
        Next
        If LHS_key < Math.Min(CDbl(LHS(0)), CDbl(LHS(LHS.Length - 1))) Then
            X = CDbl(tBody(0))
        ElseIf LHS_key > Math.Max(CDbl(LHS(0)), CDbl(LHS(LHS.Length - 1))) Then
            X = CDbl(tBody(LHS.Length - 1))
        End If
    End Sub
    ''' <summary>
    ''' Returns the smallest of A, B and C and sets indx to its position; A is tested first, then B,
    ''' so ties go to the earlier argument. An omitted C is positive infinity, so MIN3(i, 4, 2)
    ''' returns 2 with i = 2.
    ''' </summary>
    Public Function MIN3(ByRef indx As Integer, ByVal A As Single, ByVal B As Single, Optional ByVal C As Single = Single.PositiveInfinity) As Single

        If A <= B And A <= C Then
            indx = 1
            Return A
        ElseIf B <= A And B <= C Then
            indx = 2
            Return B
        Else
            indx = 3
            Return C
        End If

    End Function

    ''' <summary>
    ''' Double version of MIN3 with the same tie and default rules; MIN3(i, 3, 3, 1) returns 1 with
    ''' i = 3.
    ''' </summary>
    Public Function MIN3(ByRef indx As Integer, ByVal A As Double, ByVal B As Double, Optional ByVal C As Double = Double.PositiveInfinity) As Double

        If A <= B And A <= C Then
            indx = 1
            Return A
        ElseIf B <= A And B <= C Then
            indx = 2
            Return B
        Else
            indx = 3
            Return C
        End If

    End Function

    ''' <summary>
    ''' Returns the largest of A, B and C with its position in indx; earlier arguments win ties, and
    ''' an omitted C is negative infinity, so ordinary values beat it.
    ''' </summary>
    Public Function MAX3(ByRef indx As Integer, ByVal A As Single, ByVal B As Single, Optional ByVal C As Single = Single.NegativeInfinity) As Single

        If A >= B And A >= C Then
            indx = 1
            Return A
        ElseIf B >= A And B >= C Then
            indx = 2
            Return B
        Else
            indx = 3
            Return C
        End If

    End Function

    ''' <summary>
    ''' Double version of MAX3; MAX3(i, 5, 8, 8) returns 8 with i = 2 because B is tested before C.
    ''' </summary>
    Public Function MAX3(ByRef indx As Integer, ByVal A As Double, ByVal B As Double, Optional ByVal C As Double = Double.NegativeInfinity) As Double

        If A >= B And A >= C Then
            indx = 1
            Return A
        ElseIf B >= A And B >= C Then
            indx = 2
            Return B
        Else
            indx = 3
            Return C
        End If

    End Function

    ''' <summary>
    ''' Returns the smallest of five values with its position 1 to 5 in indx; A to D are tested in
    ''' order, so a tie goes to the earliest argument, and E is the fallback.
    ''' </summary>
    Public Function MIN5(ByRef indx As Integer, ByVal A As Single, ByVal B As Single, ByVal C As Single, ByVal D As Single, ByVal E As Single) As Single

        If A <= B And A <= C And A <= D And A <= E Then
            indx = 1
            Return A
        ElseIf B <= A And B <= C And B <= C And B <= D And B <= E Then
            indx = 2
            Return B
        ElseIf C <= A And C <= B And C <= D And C <= E Then
            indx = 3
            Return C
        ElseIf D <= A And D <= B And D <= C And D <= E Then
            indx = 4
            Return D
        Else
            indx = 5
            Return E
        End If

    End Function

    ''' <summary>
    ''' Double version of MIN5; MIN5(i, 6, 2, 9, 2, 4) returns 2 with i = 2.
    ''' </summary>
    Public Function MIN5(ByRef indx As Integer, ByVal A As Double, ByVal B As Double, ByVal C As Double, ByVal D As Double, ByVal E As Double) As Double

        If A <= B And A <= C And A <= D And A <= E Then
            indx = 1
            Return A
        ElseIf B <= A And B <= C And B <= C And B <= D And B <= E Then
            indx = 2
            Return B
        ElseIf C <= A And C <= B And C <= D And C <= E Then
            indx = 3
            Return C
        ElseIf D <= A And D <= B And D <= C And D <= E Then
            indx = 4
            Return D
        Else
            indx = 5
            Return E
        End If

    End Function

    ''' <summary>
    ''' Returns the largest of five values with its 1-based position in indx; earlier arguments win
    ''' ties and E is the fallback.
    ''' </summary>
    Public Function MAX5(ByRef indx As Integer, ByVal A As Single, ByVal B As Single, ByVal C As Single, ByVal D As Single, ByVal E As Single) As Single

        If A >= B And A >= C And A >= D And A >= E Then
            indx = 1
            Return A
        ElseIf B >= A And B >= C And B >= C And B >= D And B >= E Then
            indx = 2
            Return B
        ElseIf C >= A And C >= B And C >= D And C >= E Then
            indx = 3
            Return C
        ElseIf D >= A And D >= B And D >= C And D >= E Then
            indx = 4
            Return D
        Else
            indx = 5
            Return E
        End If

    End Function

    ''' <summary>
    ''' Double version of MAX5; MAX5(i, 1, 7, 3, 7, 7) returns 7 with i = 2.
    ''' </summary>
    Public Function MAX5(ByRef indx As Integer, ByVal A As Double, ByVal B As Double, ByVal C As Double, ByVal D As Double, ByVal E As Double) As Double

        If A >= B And A >= C And A >= D And A >= E Then
            indx = 1
            Return A
        ElseIf B >= A And B >= C And B >= C And B >= D And B >= E Then
            indx = 2
            Return B
        ElseIf C >= A And C >= B And C >= D And C >= E Then
            indx = 3
            Return C
        ElseIf D >= A And D >= B And D >= C And D >= E Then
            indx = 4
            Return D
        Else
            indx = 5
            Return E
        End If

    End Function

    ''' <summary>
    ''' Keeps a running maximum over every entry converted with CDbl; the negative infinity seed is
    ''' also the result for an empty list.
    ''' </summary>
    Public Function get_maximum_of_arrayList(myarraylist As ArrayList) As Double
        get_maximum_of_arrayList = Double.NegativeInfinity
        For i = 0 To myarraylist.Count - 1
            get_maximum_of_arrayList = Math.Max(CDbl(myarraylist(i)), get_maximum_of_arrayList)
        Next
    End Function

    ''' <summary>
    ''' Running minimum seeded with positive infinity, which is also what an empty list returns.
    ''' </summary>
    Public Function get_minimum_of_arrayList(myarraylist As ArrayList) As Double
        get_minimum_of_arrayList = Double.PositiveInfinity
        For i = 0 To myarraylist.Count - 1
            get_minimum_of_arrayList = Math.Min(CDbl(myarraylist(i)), get_minimum_of_arrayList)
        Next
    End Function

    ''' <summary>
    ''' Copies the array, sorts the copy ascending and returns its last element, so the caller's
    ''' array keeps its order. The array needs at least one element, since otherwise newAr stays
    ''' Nothing.
    ''' </summary>
    Public Function get_maximum_of_array(myarray() As Double) As Double
        Dim ar As Integer = myarray.Length - 1
        Dim newAr() As Double = Nothing
        For i = 0 To ar
            ReDim Preserve newAr(i)
            newAr(i) = myarray(i)
        Next
        Array.Sort(newAr)
        get_maximum_of_array = newAr(newAr.Length - 1)
    End Function

    ''' <summary>
    ''' Maximum over the inclusive range startindx to endindx, with endindx cut to the last index
    ''' and a negative startindx raised to 0. For example, {5, 9, 2, 7} with 1 and 10 copies {9, 2,
    ''' 7} and returns 9. The clipped range must hold at least one index.
    ''' </summary>
    Public Function get_maximum_of_array(myarray() As Double, startindx As Integer, endindx As Integer) As Double

        Dim ar As Integer = myarray.Length - 1
        If endindx > ar Then endindx = ar
        If startindx < 0 Then startindx = 0
        Dim newAr() As Double = Nothing
        For i = startindx To endindx
            ReDim Preserve newAr(i - startindx)
            newAr(i - startindx) = myarray(i)
        Next
        Array.Sort(newAr)
        get_maximum_of_array = newAr(newAr.Length - 1)
    End Function

    ''' <summary>
    ''' Same copy-and-sort approach, returning the first element of the sorted copy; the input must
    ''' not be empty.
    ''' </summary>
    Public Function get_minimum_of_array(myarray() As Double) As Double

        Dim ar As Integer = myarray.Length - 1
        Dim newAr() As Double = Nothing
        For i = 0 To ar
            ReDim Preserve newAr(i)
            newAr(i) = myarray(i)
        Next
        Array.Sort(newAr)
        get_minimum_of_array = newAr(0)
    End Function

    ''' <summary>
    ''' Minimum over the clipped inclusive range; {5, 9, 2, 7} with 0 and 1 returns 5.
    ''' </summary>
    Public Function get_minimum_of_array(myarray() As Double, startindx As Integer, endindx As Integer) As Double

        Dim ar As Integer = myarray.Length - 1
        If endindx > ar Then endindx = ar
        If startindx < 0 Then startindx = 0
        Dim newAr() As Double = Nothing
        For i = startindx To endindx
            ReDim Preserve newAr(i - startindx)
            newAr(i - startindx) = myarray(i)
        Next
        Array.Sort(newAr)
        get_minimum_of_array = newAr(0)
    End Function
End Class

End Namespace
