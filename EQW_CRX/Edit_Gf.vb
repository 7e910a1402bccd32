''' <summary>
''' Routines that transform frequency-indexed curves held in GF_Data, where fx holds the frequency
''' axis and Gf the value at each point. They combine two curves point by point, pick out local
''' peaks, shift a curve along its samples, fill a curve with an analytic response, smooth it with a
''' Parzen-style window and resample it onto a fixed 8192-point grid. Each routine fills its output
''' through Init before writing, and all except Cal_Fnc take fx from the input.
''' </summary>
Module Edit_Gf
    Public Sub Cal_GfxGf(ByVal Gf1 As GF_Data, ByVal Gf2 As GF_Data, ByRef Gfm As GF_Data, ByVal sw As Integer)

        ' An empty Gf1 leaves Gfm untouched; otherwise sw = 0 multiplies and any other sw divides,
        ' and Gf2 must hold at least Gf1.ng points.
        If Gf1.ng <> 0 Then
            Gfm.Init(Gf1.ng)

            For i As Long = 0 To Gfm.ng - 1
                Gfm.fx(i) = Gf1.fx(i)
                If sw = 0 Then
                    Gfm.Gf(i) = Gf1.Gf(i) * Gf2.Gf(i)
                Else
                    Gfm.Gf(i) = Gf1.Gf(i) / Gf2.Gf(i)
                End If
            Next
        End If

    End Sub

    Public Sub Set_Gf_Peek(ByVal Gfm As GF_Data, ByVal Gfn As GF_Data, ByRef Gfk As GF_Data)
        Dim N As Integer
        Dim L As Integer
        Dim FCM() As Integer
        Dim FCN() As Integer

        Dim xx() As Double = New Double(CInt(Gfm.ng - 1)) {}
        Dim yy() As Double = New Double(CInt(Gfm.ng - 1)) {}
        Dim zz() As Integer = New Integer(CInt(Gfm.ng - 1)) {}

        Dim xx2() As Double = New Double(CInt(Gfm.ng - 1)) {}
        Dim yy2() As Double = New Double(CInt(Gfm.ng - 1)) {}
        Dim zz2() As Integer = New Integer(CInt(Gfm.ng - 1)) {}


        N = CInt(Gfm.ng)
        ' zz keeps each point's original index so it survives the filtering below and ends up in
        ' Gfk.nb.
        For i As Long = 0 To Gfm.ng - 1
            xx(i) = Gfm.fx(i)
            yy(i) = Gfn.Gf(i)
            zz(i) = CInt(i)
        Next
        '±ÊÈè÷_Ìßé¯Ä
        For cnu = 0 To 0
            ReDim FCM(N - 1)
            ReDim FCN(N - 1)
            'ÁÏ¸ÁÜÏ×²ÊÞ¶¯Àâ©°¸°¼®³
            For L = 1 To N - 2
                ' A point counts as a peak only when it strictly rises from its left neighbour and
                ' strictly falls to its right one, so flat tops and both end points are never
                ' kept. For yy = 1,3,2,4,1 the peaks are at indices 1 and 3.
                If (yy(L) - yy(L - 1)) > 0.0# Then
                    FCM(L) = 1
                Else
                    FCM(L) = 0
                End If
                If (yy(L + 1) - yy(L)) < 0.0# Then
                    FCN(L) = 1
                Else
                    FCN(L) = 0
                End If
            Next

            L = 0
            'Àßµ»Þ²ÊÄÞ¯¸¸Ø°Ì§²Ý
            For i = 1 To N - 2
                If FCM(i) <> 0 And FCN(i) <> 0 Then
                    xx2(L) = xx(i)
                    yy2(L) = yy(i)
                    zz2(L) = zz(i)
                    L = L + 1
                End If
            Next i
            'Ã×ÝÃØ½
            N = L

            ' The peaks are copied back to the front of xx, yy and zz, and N now counts only them.
            For i = 0 To N - 1
                xx(i) = xx2(i)
                yy(i) = yy2(i)
                zz(i) = zz2(i)
            Next
        Next cnu

        Gfk.Init(N)
        For i = 0 To N - 1
            Gfk.fx(i) = xx(i)
            Gfk.Gf(i) = yy(i)
            Gfk.nb(i) = zz(i)
        Next i
    End Sub

    Public Sub Shift_Gf(ByVal Gfm As GF_Data, ByRef Gfk As GF_Data, ByVal pt As Integer)

        If Gfm.ng <> 0 Then
            Gfk.Init(Gfm.ng)
            For i As Long = 0 To Gfm.ng - 1
                Gfk.fx(i) = Gfm.fx(i)
                ' A positive pt moves values to higher indices; values pushed past either end are
                ' dropped, while fx stays unshifted.
                If (i + pt >= 0) And (i + pt <= (Gfm.ng - 1)) Then
                    Gfk.Gf(i + pt) = Gfm.Gf(i)
                End If
            Next

            ' The gap left at the start is filled with the first value; for ng = 5 and pt = 2, Gf
            ' becomes g0,g0,g0,g1,g2. |pt| must stay below ng for these fill loops to stay in
            ' range.
            If pt > 0 Then
                For i As Integer = 0 To pt - 1
                    Gfk.Gf(i) = Gfm.Gf(0)
                Next i

            End If

            If pt < 0 Then
                For i As Long = (Gfm.ng - 1 + pt) To (Gfm.ng - 1)
                    Gfk.Gf(i) = Gfm.Gf(Gfm.ng - 1)
                Next i

            End If

        End If
    End Sub
    Public Sub Cal_Fnc(ByRef Gfk As GF_Data, ByVal f0 As Double, ByVal p0 As Double, ByVal p1 As Double)

        ' With wf = pi/(2*f0), the argument wf*f reaches pi/2 at f = f0, where the value peaks at
        ' 1/q0 = zp/p1, and pi at 2*f0, where it returns to 1 and meets the constant used above
        ' that.
        Dim pi As Double = Math.Acos(-1.0F)
        Dim zp = (26.1 * Math.Pow(p0, 0.21))
        Dim q0 As Double

        Dim f As Double
        Dim wf As Double = pi / 2.0 / f0
        q0 = p1 / zp
        For i As Long = 0 To Gfk.ng - 1
            f = Gfk.fx(CInt(i))
            If f <= 2.0 * f0 Then
                Gfk.Gf(CInt(i)) = 1.0 / Math.Sqrt(Math.Pow(Math.Cos(wf * f), 2.0) + Math.Pow((q0 * Math.Sin(wf * f)), 2.0))
            Else
                Gfk.Gf(CInt(i)) = 1.0
            End If
        Next
    End Sub

    Public Sub Set_Parzen_Window(ByVal Gfm As GF_Data, ByRef Gfk As GF_Data)
        Dim N As Integer
        Dim L As Integer
        Dim nrang As Integer
        Dim p5 As Double = 0.05
        p5 = 5.0 / 25.0

        ' p5 ends up as 0.2, and nrang covers two bandwidths on each side; for df = 0.01 that is
        ' 40 samples.
        Dim wc As Double = 1.8543046357615893 / p5
        ' The step is taken from the first two points, so fx must be evenly spaced with at least
        ' two points.
        Dim df As Double = Gfm.fx(1) - Gfm.fx(0)

        nrang = CInt(p5 / df * 2.0)

        Dim f As Double
        Dim pi As Double = Math.Acos(-1.0F)
        Dim wh As Double

        N = CInt(Gfm.ng)
        Gfk.Init(N)

        For i As Integer = 0 To N - 1
            Gfk.fx(i) = Gfm.fx(i)
            For L = i - nrang To i + nrang
                If (L >= 0) AndAlso (L <= N - 1) Then
                    f = df * pi * wc / 2.0 * (i - L)
                    ' Near zero lag sin(f)/f would divide by zero, so its limit of 1 is used.
                    If Math.Abs(f) < 0.000000001 Then
                        wh = 1.0F
                    Else
                        wh = Math.Sin(f) / f
                    End If
                    ' The sum builds directly in Gfk.Gf(i), which assumes Init leaves it at zero;
                    ' near the ends fewer neighbours contribute and the result is not
                    ' renormalised.
                    Gfk.Gf(i) += Gfm.Gf(L) * 3.0 / 4.0 * wc * Math.Pow(wh, 4.0F)
                End If
            Next L
            Gfk.Gf(i) *= df

        Next i
    End Sub

    Public Sub Set_DGF_Fnc(ByRef Gfk As GF_Data)

        Dim gfstm As Double
        Dim xx() As Double = New Double(CInt(Gfk.ng - 1)) {}
        Dim yy() As Double = New Double(CInt(Gfk.ng - 1)) {}

        Dim xs(), ys() As Double
        Dim ir, i2 As Integer
        Dim st1, st2 As Integer
        Dim M As Integer

        ' The grid runs from gfstm up to 8192 * gfstm = 50 in equal steps.
        gfstm = 0.006103515625

        For i As Long = 0 To Gfk.ng - 1
            xx(CInt(i)) = Gfk.fx(CInt(i))
            yy(CInt(i)) = Gfk.Gf(CInt(i))
        Next

        ReDim xs(8192 - 1)
        ReDim ys(8192 - 1)
        For i As Integer = 0 To xs.Length - 1
            xs(i) = gfstm * (i + 1)
            st1 = 0
            st2 = 0
            ' M is not reset for each point, so when no interval holds xs(i) the previous M is
            ' reused; at the start it is 0, which selects the first three samples.
            For j As Integer = 1 To xx.Length - 1
                If xx(j - 1) < xs(i) And xs(i) <= xx(j) Then
                    M = j
                    Exit For
                End If
            Next j
            If M - 1 < 0 Then
                st1 = 1
            End If
            If M + 1 > xx.Length - 1 Then
                st2 = 1
            End If

            ' The three-sample window is clamped to the ends of the data, so at least three input
            ' points are needed.
            If st1 <> 0 Then
                ir = 0
                i2 = ir + 2
            ElseIf st2 <> 0 Then
                i2 = xx.Length - 1
                ir = i2 - 2
            Else
                ir = M - 1
                i2 = M + 1
            End If
            Dim xt() As Double = New Double(2) {}
            Dim yt() As Double = New Double(2) {}
            Dim n As Integer = 0
            For k As Integer = ir To i2
                xt(n) = xx(k)
                yt(n) = yy(k)
                n += 1
            Next
            ' Past the last input frequency the last value is held instead of extrapolating.
            If xs(i) <= xx(xx.Length - 1) Then
                ys(i) = CalTool.jcal_Ragranju(xt.Length, xt, yt, xs(i))
            Else
                ys(i) = yy(yy.Length - 1)
            End If
            ' Negative results are replaced by 0.2.
            If ys(i) < 0.0# Then
                ys(i) = 0.2
            End If
        Next i

        Gfk.Init(8192)
        For i As Long = 0 To Gfk.ng - 1
            Gfk.fx(CInt(i)) = xs(CInt(i))
            Gfk.Gf(CInt(i)) = ys(CInt(i))
        Next

    End Sub

End Module
