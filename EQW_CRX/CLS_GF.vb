''' <summary>
''' Stores sampled curves as GF_Data, a count ng with parallel fx and Gf arrays, and groups the
''' program's curves in GF_List. Init sizes the arrays, Copy clones one value's arrays into another,
''' and Data_Chk returns True when the count or any Gf sample differs. GF_List runs Copy and
''' Data_Chk pairwise over its members, so both sides need Init first so their arrays exist with
''' matching lengths.
''' </summary>
Module Include_Gf
Structure GF_Data
    Dim ng As Long '      '最大周期数(GF_file.datの行数)
    Dim fx() As Double  '      'X軸(周期(fx)or加速度)
    Dim Gf() As Double  '      'Y軸(周期(Gf)or加速度)
    Dim nb() As Integer
    Dim Pfx As Double
    Dim PGf As Double
    Dim SW As Integer '   '最大加速度の案分計算のSW
    ''' <summary>
    ''' Only ng, fx and Gf are taken. Pfx, PGf and SW keep their own values, and nb is reallocated
    ''' as zeros. When the source ng is zero or less, the arrays are left as they were.
    ''' </summary>
    Sub Copy(ByVal mGf As GF_Data)
        ng = mGf.ng
        If (ng > 0) Then
            ReDim fx(ng - 1)
            ReDim Gf(ng - 1)
            ReDim nb(ng - 1)
            fx = mGf.fx.Clone 'fx
            Gf = mGf.Gf.Clone 'Gf
        End If
    End Sub
    ''' <summary>
    ''' True means a change: a different ng, or the first index whose Gf differs; fx is never
    ''' compared. Example: ng 3 on both sides with Gf {1,2,3} against {1,2,4} returns True at index
    ''' 2.
    ''' </summary>
    Function Data_Chk(ByVal mGf As GF_Data) As Boolean
        '******************************************************
        '*  データの変更一致をチェックする関数                *
        '******************************************************
        If ng <> mGf.ng Then
            Return True
        ElseIf ng = 0 Then
            Return False
        Else
            For i = 0 To (ng - 1)
                If Gf(i) <> mGf.Gf(i) Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function
    Sub Init(ByVal n As Long)
        '******************************************************
        '*  初期化を行うサブルーチン                          *
        '******************************************************
        ng = n
        ' For n of zero or less one slot is still allocated, so the arrays are never Nothing,
        ' while ng keeps n and marks the curve as empty.
        If (n > 0) Then
            ReDim fx(n - 1)
            ReDim Gf(n - 1)
            ReDim nb(n - 1)
        Else
            ReDim fx(0)
            ReDim Gf(0)
            ReDim nb(0)
        End If
    End Sub
End Structure
Structure GF_List
    Dim Init_Prcs As Integer
    Dim Gfi As GF_Data     '入力加速度時刻歴波
    Dim EFc() As GF_Data      '地震波
    Dim AGf As GF_Data     '最大加速度調整地震基盤波
    Dim Gfs() As GF_Data   ' 地震荷重
    Dim Gfp() As GF_Data   '地震荷重スペクトル
    Dim CPf As GF_Data     '最終時刻歴応答
    Dim Gf1() As GF_Data   ' 水平入力加速度時刻歴
    Dim Gf3() As GF_Data   ' 上下入力加速度時刻歴

    Sub Init()
        '******************************************************
        '*  初期化を行うサブルーチン                          *
        '******************************************************
        Init_Prcs = 1
        ' Gfs and Gfp get three entries (0 to 2) and EFc, Gf1 and Gf3 get two; the later loops
        ' index Gf1 and Gf3 with EFc's length, so those three must stay the same size.
        ReDim Gfs(2)
        ReDim Gfp(2)
        ReDim EFc(1)
        ReDim Gf1(1)
        ReDim Gf3(1)
        Init_ng()
    End Sub
    Sub Init_ng()
        Gfi.ng = 0
        AGf.ng = 0
        For i = 0 To Gfs.Length - 1
            Gfs(i).ng = 0
        Next
        CPf.ng = 0
        For i = 0 To EFc.Length - 1
            EFc(i).ng = 0
            Gf1(i).ng = 0
            Gf3(i).ng = 0
        Next
    End Sub
    Sub Copy(ByVal mlGf As GF_List)
        '******************************************************
        '*  コピーを行うサブルーチン                          *
        '******************************************************
        Gfi.Copy(mlGf.Gfi)
        AGf.Copy(mlGf.AGf)
        ' Gfp is walked with Gfs's length, and the source list's arrays must be at least as long
        ' as this list's, or the indexing throws.
        For i = 0 To Gfs.Length - 1
            Gfs(i).Copy(mlGf.Gfs(i)) 'th0.0.9.0
            Gfp(i).Copy(mlGf.Gfp(i)) 'th0.0.9.0
        Next
        CPf.Copy(mlGf.CPf)
        For i = 0 To EFc.Length - 1
            EFc(i).Copy(mlGf.EFc(i))
            Gf1(i).Copy(mlGf.Gf1(i))
            Gf3(i).Copy(mlGf.Gf3(i))
        Next
    End Sub
    Function Data_Chk(ByVal mlGf As GF_List) As Boolean
        '******************************************************
        '*  データの変更一致をチェックする関数                *
        '******************************************************
        Data_Chk = False
        ' Or does not short-circuit, so every member's Data_Chk runs even after a difference is
        ' found; Gfp is copied but never compared.
        Data_Chk = Data_Chk Or Gfi.Data_Chk(mlGf.Gfi)
        Data_Chk = Data_Chk Or AGf.Data_Chk(mlGf.AGf)
        For i = 0 To Gfs.Length - 1
            Data_Chk = Data_Chk Or Gfs(i).Data_Chk(mlGf.Gfs(i))
        Next
        Data_Chk = Data_Chk Or CPf.Data_Chk(mlGf.CPf)
        For i = 0 To EFc.Length - 1
            Data_Chk = Data_Chk Or EFc(i).Data_Chk(mlGf.EFc(i))
            Data_Chk = Data_Chk Or Gf1(i).Data_Chk(mlGf.Gf1(i))
            Data_Chk = Data_Chk Or Gf3(i).Data_Chk(mlGf.Gf3(i))
        Next
    End Function
End Structure
End Module
