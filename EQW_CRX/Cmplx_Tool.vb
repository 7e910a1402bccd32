' Spectral processing of wave records on 16384-point arrays. Set_ACC loads a record with zero
' padding, Cal_Wv_to_Fs runs the forward FFT and divides by N, and Cal_Div_AwSt splits every bin
' into amplitude and phase. Set_Cal_Spc stops there and copies the amplitudes into a GF_Data.
' Set_Cal_JWT goes on: it scales the amplitudes by Gft/Gfs, rebuilds the bins and mirrors the
' upper half as conjugates, then inverts back to a record through Get_ACC. The module arrays are
' scratch space shared by these calls, and each call overwrites them.
Imports System.Numerics
Imports System.Math

Module Cmplx_Tool
    ''' <summary>
    ''' ACS holds the latest forward spectrum, and SaveFile_Wf writes whatever it holds.
    ''' </summary>
    Private ACS() As Complex
    Private ACT() As Complex
    Private Aws() As Double
    Private Awt() As Double
    Private Std() As Double

    '伝達関数を求める
    Public Sub Set_Cal_JWT(ByRef mJW As Include_Js.JW_List)
        '速度波形なのでSのみ初期設定する
        Set_ACC(ACS, mJW.Jws)
        Cal_Wv_to_Fs(ACS)
        Cal_Div_AwSt(ACS, Aws, Std) '真の振幅、位相を取り出す
        Cal_Hsi_Aw(Awt, Aws, mJW.Gfs.Gf, mJW.Gft.Gf)  '伝達関数（振幅）を求める
        Cal_Uni_AwSt(ACT, Awt, Std) '目的とする速度ｉ加速度の複素数を求める
        Cal_Fs_to_Wv(ACT)
        Get_ACC(ACT, mJW.Jwt)
    End Sub
    '地震波形の対応するスペクトルを求める
    Public Sub Set_Cal_Spc(ByRef mGf As Include_Gf.GF_Data, mJs As Include_Js.JW_Data)
        '速度または加速度の一方をもとめる
        '速度波形なのでSのみ初期設定する
        Set_ACC(ACS, mJs)
        Cal_Wv_to_Fs(ACS)
        Cal_Div_AwSt(ACS, Aws, Std) '真の振幅、位相を取り出す
        Copy_to_Awh(Aws, mGf)

    End Sub
    Public Sub Copy_to_Awh(Awh() As Double, ByRef mGf As Include_Gf.GF_Data)
        Dim i As Long
        mGf.Init(8192)
        ' Frequencies start at zero here, fx(i) = i·Wf, with Wf = 100/16384 Hz.
        Dim Wf As Double = 0.006103515625
        For i = 0 To mGf.ng - 1
            mGf.fx(i) = Wf * i
            mGf.Gf(i) = Awh(i)
        Next
    End Sub
    Public Sub Set_ACC(ByRef a() As Complex, Wv As Include_Js.JW_Data)
        Dim i As Long
        Dim n As Integer

        ' Wv.ng must not exceed 16384; shorter records are zero padded.
        n = 16384 '大きい方に合わせる
        ReDim a(n - 1)

        For i = 0 To Wv.ng - 1
            a(i) = New Complex(Wv.Ac(i), 0)
        Next
        For i = Wv.ng To n - 1
            a(i) = New Complex(0, 0)
        Next
    End Sub
    Public Sub Get_ACC(ByVal a() As Complex, ByRef Wv As Include_Js.JW_Data)
        Dim i As Long

        Wv.ng = a.Length
        Wv.Init(a.Length)
        For i = 0 To Wv.ng - 1
            ' The 0.01 step matches Wf = 100/16384; only the real part of each bin is kept.
            Wv.tx(i) = 0.01 * i
            Wv.Ac(i) = a(i).Real
        Next
    End Sub

    Public Sub Cal_Wv_to_Fs(ByRef a() As Complex)
        FFT(-1, a)
        ' Forward kernel exp(-i…) scaled by 1/N, so the inverse in Cal_Fs_to_Wv needs no further
        ' scaling.
        Cal_DivN(a)

    End Sub
    Private Sub Cal_Fs_to_Wv(ByRef a() As Complex)
        ' Rebuilding the upper half from conjugates of the lower half makes the inverse real; bins
        ' 0 and N/2 are left unchanged.
        Cal_Conj(a)
        FFT(1, a)
    End Sub
    Private Sub Cal_DivN(ByRef a() As Complex)
        Dim i As Integer
        For i = 0 To a.Length - 1
            a(i) /= a.Length
        Next
    End Sub
    Private Sub Cal_Conj(ByRef a() As Complex)
        Dim i, k As Integer

        k = (a.Length / 2) - 1
        ' For N = 8, a(5), a(6) and a(7) take the conjugates of a(3), a(2) and a(1).
        For i = (a.Length / 2) + 1 To a.Length - 1
            a(i) = Complex.Conjugate(a(k))
            k -= 1
        Next
    End Sub
    ''' <summary>
    ''' In-place radix-2 transform; N must be a power of two. sw = -1 gives kernel exp(-iπk/j) and
    ''' sw = 1 gives exp(+iπk/j).
    ''' </summary>
    Private Sub FFT(ByVal sw As Integer, ByRef a() As Complex)
        Dim i, j, nz, h As Integer
        Dim n As Integer = a.Length
        Dim zz, uu, vv As Double
        Dim pi As Double = System.Math.Acos(-1)
        Dim pp, q, r As Integer
        Dim cz, cr, temp, rr As Complex

        pp = System.Math.Round(System.Math.Log(n + 1) / System.Math.Log(2))
        q = 0
        ' Bit-reversal reordering: q tracks the reversed index of i, and each pair is swapped
        ' once, when i < q.
        For i = 0 To n - 1
            If i < q Then
                cr = a(q)
                cz = a(i)
                a(i) = cr
                a(q) = cz
            End If

            r = n / 2
            Do While q + 1 > r
                q = q - r
                r = r / 2
                If r < 2 Then Exit Do
            Loop
            q = q + r
        Next

        j = 1
        ' Butterflies of width nz = 2j combine a(r) and a(r + j) using twiddle exp(iπ·sw·i/j).
        Do While j < n
            nz = j * 2
            For i = 0 To j - 1
                h = sw * i
                uu = pi * h / j
                For r = i To n - 1 Step nz
                    q = r + j
                    zz = Exp(0) * Cos(uu)
                    ' ◆Exp(-j*uu) = Cos(uu) - j*Sin(uu)
                    ' ◆Exp(+j*uu) = Cos(uu) + j*Sin(uu)
                    vv = Exp(0) * Sin(uu)
                    cr = New Complex(zz, vv)
                    cz = a(r)
                    temp = a(q) * cr
                    rr = cz - temp
                    a(q) = rr
                    rr = cz + temp
                    a(r) = rr
                Next
            Next
            j = nz
        Loop

    End Sub
    Private Sub Cal_Div_AwSt(ByVal a() As Complex, ByRef Awh() As Double, ByRef Sth() As Double)
        Dim i As Integer
        ReDim Awh(a.Length - 1) : ReDim Sth(a.Length - 1)  '大きさと位相を設定する
        Dim p, q, u, v, f, tha As Double
        Dim comz As Complex
        Dim inh As Complex

        inh = New Complex(0, 1)
        For i = 0 To a.Length - 1
            p = a(i).Real : q = a(i).Imaginary
            '大きさ
            f = Sqrt(p * p + q * q) : tha = Atan(q / p)
            '複素数の時計算値に誤差があるため検証
            comz = f * Complex.Exp(tha * inh)
            u = comz.Real : v = comz.Imaginary
            If ((Abs(p - u) > (1.0E-9)) And (Abs(q - v) > (1.0E-9))) Or ((Math.Abs(p - u) > 1.0E-9) And (Math.Abs(q - v) < 1.0E-9)) Then
                tha += Math.Acos(-1) : comz = f * Complex.Exp(tha * inh)
                u = comz.Real : v = comz.Imaginary

            End If
            Awh(i) = f : Sth(i) = tha

        Next

    End Sub
    Private Sub Cal_Uni_AwSt(ByRef a() As Complex, ByVal Awh() As Double, ByVal Sth() As Double)
        Dim i As Integer
        Dim p, q As Double
        Dim comz As Complex

        ReDim a(Awh.Length - 1)

        Dim inh As Complex = New Complex(0, 1)
        For i = 0 To a.Length - 1
            p = Awh(i) : q = Sth(i)
            ' Rebuilds each bin as amplitude·e^(i·phase).
            a(i) = p * Complex.Exp(q * inh)
        Next
    End Sub

    Private Sub Cal_Hsi_Aw(ByRef Aw1() As Double, ByVal Aw2() As Double, ByVal Gfs() As Double, ByVal Gft() As Double)
        Dim i As Integer
        '地表の振幅 * 2E-1 は伝達関数(JW)となり 反地表の伝達関数(Gft)で割ることで地表の自動関数が求まる

        ReDim Aw1(Aw2.Length - 1)
        ' Only the first Gfs.Length entries are scaled and the rest of Aw1 stays zero. A zero Gfs
        ' value divides by zero.
        For i = 0 To Gfs.Length - 1
            Aw1(i) = Aw2(i) * Gft(i) / Gfs(i)
        Next
    End Sub
    Public Function SaveFile_Wf(ByVal Sr As System.IO.StreamWriter, ByVal sw As Integer)

        ' Any exception, including ACS not yet set, ends writing and returns -1. Success returns 0.
        Try
            Dim n, i As Integer   '表示範囲の指定（１行に収まる範囲）
            Dim strs As String
            n = ACS.Length - 1
            For i = 0 To n
                ' sw 0 writes real parts and 1 imaginary parts; any other value writes both, comma
                ' separated. Each bin goes on one line with 24 decimals.
                Select Case sw
                    Case 0 : strs = Format(ACS(i).Real, "#0.000000000000000000000000")
                    Case 1 : strs = Format(ACS(i).Imaginary, "#0.000000000000000000000000")
                    Case Else
                        strs = Format(ACS(i).Real, "#0.000000000000000000000000") & "," & Format(ACS(i).Imaginary, "#0.000000000000000000000000")
                End Select
                Sr.WriteLine(strs)
            Next
        Catch ex As Exception
            Return -1
        End Try
        Return 0
    End Function
End Module
