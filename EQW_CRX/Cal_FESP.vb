' Computes a ground-response transfer function for a fixed nine-layer soil profile. FESP reads a
' wave record and turns it into a scaled spectrum with Set_ACC and Cal_Wv_to_Fs. It multiplies
' each of the first 8192 bins by the Haskell ratio at that bin's frequency and saves |ACD|/|2·ACS|
' with the frequencies to dfx.csv. Haskell chains one 2×2 matrix per layer, built from complex
' shear modulus, density and thickness, and closes the chain with the bottom layer's impedance.
' CmpSqr, CmpCos and CmpSin compute the complex root, cosine and sine by hand.
Imports System.Numerics
Imports System.Math


Module Cal_FESP
    ''' <summary>
    ''' Module state used by FESP: the input record, its spectrum, the filtered spectrum and the
    ''' saved curve.
    ''' </summary>
    Private Jws As Include_Js.JW_Data
    Private ACS() As Complex
    Private ACD() As Complex
    Private Gfs As Include_Gf.GF_Data
    Public Sub FESP()
        Dim Wf, ct, Jw As Double
        Dim i, k, l, m As Integer
        Dim Sc As Complex

        '地層データ想定
        ReDim Ds(8)
        Dim pi As Double = System.Math.Acos(-1)
        FILE_IO_Js.Open_File_JWv(Jws, STT_PATH & "\地震波形", 0)
        Set_ACC(ACS, Jws)
        Cal_Wv_to_Fs(ACS)
        ReDim ACD(ACS.Length - 1)
        ' Clone replaces the array just allocated. Complex is a value type, so ACD changes leave
        ' ACS intact, and bins 8192 and above keep the ACS values.
        ACD = ACS.Clone

        i = 0
        Ds(i).Hs = 2.4
        Ds(i).Ro = 1.81
        Ds(i).hk = 0.03
        Ds(i).Vs = 100
        i = 1
        Ds(i).Hs = 1.7
        Ds(i).Ro = 1.74
        Ds(i).hk = 0.03
        Ds(i).Vs = 100
        i = 2
        Ds(i).Hs = 6.4
        Ds(i).Ro = 1.86
        Ds(i).hk = 0.03
        Ds(i).Vs = 130
        i = 3
        Ds(i).Hs = 2.0
        Ds(i).Ro = 1.72
        Ds(i).hk = 0.03
        Ds(i).Vs = 120
        i = 4
        Ds(i).Hs = 5.0
        Ds(i).Ro = 1.58
        Ds(i).hk = 0.03
        Ds(i).Vs = 140
        i = 5
        Ds(i).Hs = 8.5
        Ds(i).Ro = 1.52
        Ds(i).hk = 0.03
        Ds(i).Vs = 140
        i = 6
        Ds(i).Hs = 4.2
        Ds(i).Ro = 1.82
        Ds(i).hk = 0.03
        Ds(i).Vs = 140
        i = 7
        Ds(i).Hs = 1.7
        Ds(i).Ro = 1.89
        Ds(i).hk = 0.03
        Ds(i).Vs = 220
        i = 8
        ' The last entry has zero thickness and serves only as the bottom layer that closes the
        ' Haskell product.
        Ds(i).Hs = 0.0
        Ds(i).Ro = 2.02
        Ds(i).hk = 0.03
        Ds(i).Vs = 340

        '剪断変形係数の設定
        Wf = 0.006103515625
        For i = 0 To Ds.Length - 1
            Ds(i).Cal_Gd()
        Next

        For i = 0 To 8191
            ' Bin i is evaluated at (i + 1)·Wf, so the first frequency used is Wf, not zero.
            ct = (i + 1) * Wf
            Jw = 2 * pi * ct

            Sc = Haskell(Ds, Jw)  '剪断比を求める
            ACD(i) = ACS(i) * Sc
        Next

        '伝達関数（スペクトル）の保存
        Gfs.Init(8192L)
        For i = 0 To 8191
            Gfs.fx(i) = (i + 1) * Wf
            ' Since ACD = ACS·Sc, this equals |Sc|/2; a zero ACS bin gives 0/0, which is NaN.
            Gfs.Gf(i) = Complex.Abs(ACD(i)) / Complex.Abs(2 * ACS(i))
        Next
        FILE_IO_Gf.Save_File_Gfs(Gfs, STT_PATH & "\dfx.csv", "伝達関数")
    End Sub
    Public Function Haskell(Ds() As Dos_Data, omg As Double) As Complex
        Dim i As Integer
        Dim G, hs As Double
        Dim T_Mtx(1, 1), R_Mtx(1, 1), M_Mtx(1, 1) As Complex
        Dim Z As Complex = New Complex(0, 1)

        '剪断比の計算
        R_Mtx(0, 0) = New Complex(1, 0)
        R_Mtx(0, 1) = New Complex(0, 0)
        R_Mtx(1, 0) = New Complex(0, 0)
        R_Mtx(1, 1) = New Complex(1, 0)
        Dim i0, j0, k0 As Integer
        Dim g0, a1, omgn, Gmn, x0, D0 As Complex
        ' Layers run from the second-to-last up to the top with R ← R·T, giving T(n-2)…T(0). With
        ' fewer than two layers the loop never runs and M_Mtx stays zero.
        For i = Ds.Length - 2 To 0 Step -1
            M_Mtx(0, 0) = New Complex(0, 0)
            M_Mtx(0, 1) = New Complex(0, 0)
            M_Mtx(1, 0) = New Complex(0, 0)
            M_Mtx(1, 1) = New Complex(0, 0)
            '記録簿による地盤の剛性率（G)を条件に見合う（Gd)に変換する為には?
            G = Ds(i).Gd : hs = Ds(i).Gd * Ds(i).hk * 2
            ' The complex modulus is Gd(1 + 2i·hk). Dividing by Ro and taking the root gives a
            ' complex shear velocity, and ω divided by that is a complex wavenumber k.
            Gmn = New Complex(G, hs) '複素係数表示
            G = G / Ds(i).Ro : hs = hs / Ds(i).Ro
            '増幅計算用の複素S波速度
            omgn = System.Numerics.Complex.Sqrt(New Complex(G, hs))

            a1 = omg / omgn  'この時点で複素係数
            g0 = Ds(i).Hs * a1

            T_Mtx(0, 0) = System.Numerics.Complex.Cos(g0)
            T_Mtx(1, 1) = System.Numerics.Complex.Cos(g0)
            T_Mtx(0, 1) = System.Numerics.Complex.Sin(g0)
            T_Mtx(1, 0) = System.Numerics.Complex.Sin(g0) * -1
            a1 = (a1 * Gmn)
            ' T becomes [[cos g0, sin g0/(k·G*)], [-k·G*·sin g0, cos g0]].
            T_Mtx(0, 1) /= a1
            T_Mtx(1, 0) *= a1
            '証明は未検証
            For i0 = 0 To 1
                ' M was zeroed above because the product accumulates with +=; it is then copied
                ' into R for the next layer.
                For j0 = 0 To 1
                    For k0 = 0 To 1
                        M_Mtx(i0, j0) += R_Mtx(i0, k0) * T_Mtx(k0, j0)
                    Next k0
                Next j0
            Next i0
            For i0 = 0 To 1
                For j0 = 0 To 1
                    R_Mtx(i0, j0) = M_Mtx(i0, j0)
                Next j0
            Next i0
        Next
        '取りまとめ
        i = Ds.Length - 1
        G = Ds(i).Gd : hs = Ds(i).Gd * Ds(i).hk * 2
        Gmn = New Complex(G, hs) '複素係数表示
        G = G / Ds(i).Ro : hs = hs / Ds(i).Ro
        '増幅計算用の複素S波速度
        omgn = System.Numerics.Complex.Sqrt(New Complex(G, hs))
        ' This is the bottom-layer impedance k·G*; the returned value is 2/(M00 -
        ' i·M10/impedance).
        omgn = omg / omgn * Gmn
        M_Mtx(1, 0) /= omgn

        x0 = M_Mtx(0, 0) - (M_Mtx(1, 0) * Z)
        D0 = 2.0 / x0

        Return D0

    End Function
    Public Function CmpSqr(ByVal xr As Double, ByVal xi As Double) As Complex
        Dim x As Double  '--- 実行部 ---
        ' Half-angle root: for 3 + 4i, |z| = 5 and cs = 0.6, giving 2 + 1i. The imaginary sign
        ' follows xi, and a zero input makes cs 0/0.
        x = Math.Sqrt(xr * xr + xi * xi)  ' 絶対値

        Dim cs As Double = xr / x
        x = Math.Sqrt(x)
        Dim r As Double = x * Math.Sqrt(0.5 * (1 + cs))
        Dim i As Double = x * Math.Sqrt(0.5 * (1 - cs))
        If xi > 0 Then
            i *= 1
        Else
            i *= -1
        End If

        Return New Complex(r, i)
    End Function
    Public Function CmpCos(ByVal x As Complex) As Complex
        Dim r As Double = x.Real
        Dim i As Double = x.Imaginary

        ' cos(r + ii) = cos r·cosh i - i·sin r·sinh i, with cosh and sinh written out using Exp.
        Dim p1 As Double = 0.5 * Math.Cos(r) * (Math.Exp(i) + Math.Exp(-i))
        Dim p2 As Double = -0.5 * Math.Sin(r) * (Math.Exp(i) - Math.Exp(-i))

        Return New Complex(p1, p2)
    End Function
    Public Function CmpSin(ByVal x As Complex) As Complex
        Dim r As Double = x.Real
        Dim i As Double = x.Imaginary

        ' sin(r + ii) = sin r·cosh i + i·cos r·sinh i.
        Dim s1 As Double = 0.5 * Math.Sin(r) * (Math.Exp(i) + Math.Exp(-i))
        Dim s2 As Double = 0.5 * Math.Cos(r) * (Math.Exp(i) - Math.Exp(-i))

        Return New Complex(s1, s2)
    End Function
    Public Sub TEST_Cmplex()
        Dim x, y As Double
        Dim r, i As Double  '実数部、虚数部

        ' Repeats the CmpSqr, division and cosine/sine steps inline on fixed inputs; the second r
        ' and i assignments overwrite the first.
        Dim a As Complex = New Complex(4.0E+8, 4.00000005960464E+7)
        x = Complex.Abs(a) : y = a.Real / x
        x = Math.Sqrt(x)
        r = x * Math.Sqrt(0.5 * (1 + y))
        i = x * Math.Sqrt(0.5 * (1 - y))
        If (a.Imaginary > 0) Then i *= 1 Else i *= -1

        Dim b1 As Complex = New Complex(r, i)
        Dim b2 As Complex = New Complex(2 * 0.1533981, 0)
        b2 /= b1

        Dim c As Complex = New Complex(250 * 2, 0)
        c *= b2
        x = c.Real : y = c.Imaginary

        '1回目で自乗
        r = 0.5 * Math.Cos(x) * (Math.Exp(y) + Math.Exp(-y)) : i = -0.5 * Math.Sin(x) * (Math.Exp(y) - Math.Exp(-y))
        r = 0.5 * Math.Sin(x) * (Math.Exp(y) + Math.Exp(-y)) : i = 0.5 * Math.Cos(x) * (Math.Exp(y) - Math.Exp(-y))


    End Sub
End Module
