''' <summary>
''' Stores sampled series as JW_Data, a count ng with parallel tx and Ac arrays plus their display
''' maxima, and groups two such series with two GF_Data values in JW_List. Copy and Data_Chk follow
''' the same rules as GF_Data, comparing only the count and the Ac samples. Cal_Max_JW fills each
''' series' maxima through Cal_Max, then merges them into one pair of axis limits for a graph.
''' </summary>
Module Include_Js
Structure JW_Data
    Dim ng As Long '      '最大周期数(JW_file.datの行数)
    Dim tx() As Double
    Dim Ac() As Double
    Dim xmax As Double
    Dim ymax As Double

    ''' <summary>
    ''' Only ng, tx and Ac are taken. xmax and ymax keep their old values until Cal_Max runs, and a
    ''' source ng of zero or less leaves the arrays unchanged.
    ''' </summary>
    Sub Copy(ByVal mJs As JW_Data)
        '******************************************************
        '*  コピーを行うサブルーチン                          *
        '******************************************************
        ng = mJs.ng
        If (ng > 0) Then
            ReDim tx(ng - 1)
            ReDim Ac(ng - 1)
            tx = mJs.tx.Clone 'th0.0.9.0
            Ac = mJs.Ac.Clone 'th0.0.9.0
        End If
    End Sub
    Sub Init(ByVal n As Long)
        '******************************************************
        '*  初期化を行うサブルーチン                          *
        '******************************************************
        ng = n
        ' n of zero or less still allocates one slot, with ng left at n.
        If (n > 0) Then
            ReDim tx(n - 1)
            ReDim Ac(n - 1)
        Else
            ReDim tx(0)
            ReDim Ac(0)
        End If
    End Sub
    Function Data_Chk(ByVal mJs As JW_Data) As Boolean
        '******************************************************
        '*  データの変更一致をチェックする関数                *
        '******************************************************
        If ng <> mJs.ng Then
            Return True
        ElseIf ng = 0 Then
            Return False
        Else
            For i = 0 To (ng - 1)
                If Ac(i) <> mJs.Ac(i) Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function
    Sub Cal_Max()
        '******************************************************
        '*  グラフ表示のための最大値計算                      *
        '******************************************************
        Dim wk As Double
        ' With ng zero or less the previous xmax and ymax stay untouched. Both maxima start at 0,
        ' so xmax is the largest tx not below 0 and ymax the largest absolute Ac. Example: tx {0,
        ' 0.5, 1.0} and Ac {0.2, -0.8, 0.3} give xmax 1.0 and ymax 0.8.
        If ng > 0 Then
            xmax = 0.00
            ymax = 0.00
            For n = 0 To ng - 1
                If xmax < tx(n) Then
                    xmax = tx(n)
                End If
                wk = Math.Abs(Ac(n))
                If ymax < wk Then
                    ymax = wk
                End If
            Next
        End If
    End Sub
End Structure
Structure JW_List
    Dim Init_Prcs As Integer
    Dim Jws As JW_Data     '入力伝達関数
    Dim Gfs As Include_Gf.GF_Data     '入力正弦波
    Dim Gft As Include_Gf.GF_Data     '出力正弦波
    Dim Jwt As JW_Data     '出力伝達関数
    Dim xmax As Double
    Dim ymax As Double

    Sub Init()
        '******************************************************
        '*  全クラスの初期化を行うサブルーチン                *
        '******************************************************
        Init_Prcs = 1
        Init_ng()
    End Sub
    Sub Init_ng()
        '******************************************************
        '*  全クラスの長さの初期化を行うサブルーチン          *
        '******************************************************
        Jws.ng = 0
        Gfs.ng = 0
        Gft.ng = 0
        Jwt.ng = 0
    End Sub
    Sub Copy(ByVal mlJw As JW_List)
        '******************************************************
        '*  全クラスのコピーを行うサブルーチン                *
        '******************************************************
        Jws.Copy(mlJw.Jws)
        Gfs.Copy(mlJw.Gfs)
        Gft.Copy(mlJw.Gft)
        Jwt.Copy(mlJw.Jwt)
    End Sub
    Function Data_Chk(ByVal mlJw As JW_List) As Boolean
        '******************************************************
        '*  全クラスの変更一致をチェックする関数              *
        '******************************************************
        Return Gfs.Data_Chk(mlJw.Gfs) Or Gft.Data_Chk(mlJw.Gft) Or Jws.Data_Chk(mlJw.Jws) Or Jwt.Data_Chk(mlJw.Jwt)
    End Function
    Sub Cal_Max_JW()
        '******************************************************
        '*  グラフ表示のための最大値計算                      *
        '******************************************************
        xmax = 0.0 : ymax = 0.0
        Jws.Cal_Max()
        Jwt.Cal_Max()
        ' Each branch reads only series whose ng is above 0, so maxima left over in an empty
        ' series are ignored, and with both series empty the limits stay 0. Example: Jws ymax 1.5
        ' and Jwt ymax 3.2 give ymax 3.2.
        If Jws.ng > 0 And Jwt.ng > 0 Then
            If Jws.xmax > Jwt.xmax Then : xmax = Jws.xmax : Else : xmax = Jwt.xmax : End If
            If Jws.ymax > Jwt.ymax Then : ymax = Jws.ymax : Else : ymax = Jwt.ymax : End If
        ElseIf Jws.ng > 0 And Jwt.ng = 0 Then
            xmax = Jws.xmax
            ymax = Jws.ymax
        ElseIf Jws.ng = 0 And Jwt.ng > 0 Then
            xmax = Jwt.xmax
            ymax = Jwt.ymax
        End If
    End Sub
End Structure
End Module
