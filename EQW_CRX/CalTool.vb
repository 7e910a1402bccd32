''' <summary>
''' Geometric and formatting helpers. funCal_lsoto clips a segment to an axis-aligned rectangle by
''' testing it against each edge with funCal_ktn, which finds the crossing of two segments from the
''' cross products given by funCal_vec2. The other functions stand alone: a space-padded number
''' formatter, a round-up helper, Lagrange interpolation and a Shift_JIS byte counter.
''' </summary>
Module CalTool
    Public Function funCal_lsoto(ByRef sx As Double, ByRef sy As Double, ByRef ex As Double, ByRef ey As Double,
                                 ByVal xmin As Double,
                                 ByVal ymin As Double,
                                 ByVal xmax As Double,
                                 ByVal ymax As Double) As Integer
        Dim i%, k1%, k2%, k3%
        Dim xa() As Double = New Double(4) {}
        Dim ya() As Double = New Double(4) {}

        ' k1 marks the start point as outside the rectangle and k2 the end point; k3 counts the
        ' edges actually crossed.
        k1 = 0 : k2 = 0 : k3 = 0
        If (sx > xmax) Then k1 = 1
        If (sx < xmin) Then k1 = 1
        If (sy > ymax) Then k1 = 1
        If (sy < ymin) Then k1 = 1
        If (ex > xmax) Then k2 = 1
        If (ex < xmin) Then k2 = 1
        If (ey > ymax) Then k2 = 1
        If (ey < ymin) Then k2 = 1
        If (k1 <> 0 Or k2 <> 0) Then
            k3 = 0
            ' Edges are tried left, top, right, bottom. funCal_ktn writes into slot k3 even on a
            ' miss, but k3 advances only on a real crossing, so a later hit overwrites that slot.
            ' With k3 = 2 the ends take the points in this edge order, which need not follow the
            ' original direction.
            If (funCal_ktn(sx, sy, ex, ey, xmin, ymin, xmin, ymax, xa(k3), ya(k3)) = 0) Then k3 += 1
            If (funCal_ktn(sx, sy, ex, ey, xmin, ymax, xmax, ymax, xa(k3), ya(k3)) = 0) Then k3 += 1
            If (funCal_ktn(sx, sy, ex, ey, xmax, ymax, xmax, ymin, xa(k3), ya(k3)) = 0) Then k3 += 1
            If (funCal_ktn(sx, sy, ex, ey, xmax, ymin, xmin, ymin, xa(k3), ya(k3)) = 0) Then k3 += 1
            ' An end lies outside but no edge is crossed, so the segment is wholly outside: 1 is
            ' returned and the coordinates are left unchanged.
            If (k3 = 0) Then funCal_lsoto = 1 : Exit Function

            If (k3 = 2) Then
                sx = xa(0) : ex = xa(1) : sy = ya(0) : ey = ya(1)
            ElseIf (k3 = 1 And k1 = 1) Then
                sx = xa(0) : sy = ya(0)
            ElseIf (k3 = 1 And k2 = 1) Then
                ex = xa(0) : ey = ya(0)
            End If
        End If

        funCal_lsoto = 0
    End Function
    Public Function funCal_ktn(ByVal xa As Double, ByVal ya As Double,
                               ByVal xb As Double, ByVal yb As Double,
                               ByVal xc As Double, ByVal yc As Double,
                               ByVal xd As Double, ByVal yd As Double,
                               ByRef xk As Double, ByRef yk As Double) As Integer
        ' ak3 = cross(AC, CD)/cross(AB, CD) is the parameter along AB, and bk3 is the parameter
        ' along CD. For A(0,0), B(2,0), C(1,-1), D(1,1): ak1 = 4, bk1 = 2, ak3 = bk3 = 0.5, which
        ' gives point (1,0) and result 0.
        Dim ak1 As Double = funCal_vec2(xa, ya, xb, yb, xc, yc, xd, yd)
        Dim ak2 As Double = funCal_vec2(xc, yc, xd, yd, xa, ya, xb, yb)
        Dim bk1 As Double = funCal_vec2(xa, ya, xc, yc, xc, yc, xd, yd)
        Dim bk2 As Double = funCal_vec2(xc, yc, xa, ya, xa, ya, xb, yb)
        Dim ak3, bk3 As Double

        ' Near-parallel lines return -1 without writing xk or yk.
        If (System.Math.Abs(ak1) < (1.0E-10)) Then funCal_ktn = -1 : Exit Function

        ak3 = bk1 / ak1
        bk3 = bk2 / ak2
        If (System.Math.Abs(ak3) <= System.Math.Abs(bk3)) Then
            xk = xa * (1 - ak3) + (ak3 * xb)
            yk = ya * (1 - ak3) + (ak3 * yb)
        Else
            xk = xc * (1 - bk3) + (bk3 * xd)
            yk = yc * (1 - bk3) + (bk3 * yd)
        End If

        ' Result 0 means the crossing lies on both segments. The code adds 1 if it is off AB and 2
        ' if it is off CD, so 3 means off both.
        funCal_ktn = 0
        If (ak3 < 0 Or ak3 > 1) Then funCal_ktn = funCal_ktn + 1
        If (bk3 < 0 Or bk3 > 1) Then funCal_ktn = funCal_ktn + 2
    End Function
    Public Function funCal_vec2(ByVal xa As Double, ByVal ya As Double,
                                ByVal xb As Double, ByVal yb As Double,
                                ByVal xc As Double, ByVal yc As Double,
                                ByVal xd As Double, ByVal yd As Double) As Double
        Dim vec2 As Double
        ' 2D cross product of the vectors a→b and c→d; it is zero when they are parallel.
        vec2 = ((xb - xa) * (yd - yc)) - ((yb - ya) * (xd - xc))
        funCal_vec2 = vec2
    End Function
    Public Function ValToStr(ByVal x As Object, ByVal fx As String, ByVal i As Integer) As Object
        Dim ans As Object
        Dim r As Integer
        ans = Format(x, fx)
        ' Left-pads to width i. Text already longer still gets one space, e.g. "12.3" at width 6
        ' gets two.
        r = i - Len(ans)
        If (r < 0) Then r = 1
        ValToStr = Space(r) + ans
    End Function
    Public Function Mrm_Num(ByVal p As Double) As Double
        Dim d As Double
        ' Rounds up past the leading digit: 0.4 → 1, 3.7 → 4, and 345 → d = 2, (3 + 1)·100 = 400.
        ' An exact 300 also becomes 400.
        If (0 <= p And p < 1) Then Mrm_Num = 1 : Exit Function
        If (1 <= p And p < 10) Then Mrm_Num = Int(p) + 1 : Exit Function
        d = Int(System.Math.Log10(p))
        Mrm_Num = (Int(p / (10 ^ d)) + 1) * (10 ^ d)
    End Function
    Public Function jcal_Ragranju(n As Integer, xx() As Double, yy() As Double, ax As Double) As Double
        Dim i, j As Integer
        Dim ss, tt, uu As Double
        uu = 0
        ' The xx values must be distinct, since a repeat makes ss zero.
        For i = 0 To n - 1
            tt = 1
            ss = 1
            For j = 0 To n - 1
                If (i <> j) Then
                    tt = tt * (ax - xx(j))
                    ss = ss * (xx(i) - xx(j))
                End If
            Next j
            uu += (tt / ss) * yy(i)
        Next i
        jcal_Ragranju = uu
    End Function
    Public Function LenB(stTarget As String) As Integer
        ' Counts bytes under Shift_JIS, where full-width characters take two bytes and ASCII one.
        Return System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(stTarget)
    End Function
End Module
