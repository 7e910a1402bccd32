' Draws time histories of acceleration against elapsed time, on linear axes, onto a Graphics
' surface sized from a PictureBox. Draw_Moshiki_JS must run first. It stores the pixel frame, a
' horizontal range from 0 to xmax, a vertical range symmetric about zero, and the pixels-per-unit
' scales that the grid and waveform methods share. The grid method draws the zero line, the time
' ticks and the amplitude ticks, the waveform method joins the samples into a polyline, and the
' text methods write headers at fixed positions.
Imports System.Math
Imports System.Windows
Imports System.Drawing


''' <summary>
''' Points map as x = Int((t - zhx_min) * zx_scl) + 60 and y = Int((zhy_max - a) * zy_scl) + 10; the
''' 60-pixel left offset leaves room for the amplitude labels drawn at x = 5.
''' </summary>
Public Class Draw_Js
    '-------------------------------------
    Private zhx_min As Single     '// 横軸 MIN値　常用対数
    Private zhx_max As Single     '// 横軸 MAX値　常用対数
    Private zhy_min As Single     '// 縦軸　MIN値　常用対数
    Private zhy_max As Single     '// 縦軸　MAX値　常用対数
    '====================================
    Private zzx_min As Integer      '// 横軸 MIN値
    ''' <summary>
    ''' The frame is 80 pixels narrower and 50 pixels shorter than the client area; with the
    ''' 60-pixel left offset this leaves 20 pixels on the right.
    ''' </summary>
    Private zzx_max As Integer      '// 横軸 MAX値
    Private zzy_min As Integer      '// 縦軸 MIN値
    Private zzy_max As Integer      '// 縦軸 MAX値
    '----------------------------------------------
    Private zx_scl As Single      '// 横軸 スケーリング
    ''' <summary>
    ''' The scales are pixels per unit; an 800-pixel span over 0 to 200 seconds gives zx_scl = 4.
    ''' </summary>
    Private zy_scl As Single      '// 縦軸 スケーリング
#Region "時刻歴用"
    Public Sub New()
    End Sub
    '********************************************************
    '   GKS枠設定
    '   [[時刻歴用]]
    '********************************************************
    Public Sub Draw_Moshiki_JS(ByVal Pic_gm As PictureBox, _
                               ByVal xmax As Double, _
                               ByVal ymax As Double)
        '//ClientRectangleでGKS枠の描画範囲を取得します
        zzx_min = Pic_gm.ClientRectangle.Left
        ' This order must be kept, because Mk_GKS_Scl_JS divides the pixel spans by the ranges
        ' that MK_GKS_MIN_MAX_JS sets.
        zzx_max = Pic_gm.ClientRectangle.Width - 80
        zzy_min = Pic_gm.ClientRectangle.Top
        zzy_max = Pic_gm.ClientRectangle.Height - 50

        '//min-maxを求めます
        MK_GKS_MIN_MAX_JS(xmax, ymax)
        '//GKSの倍率を求めます
        Mk_GKS_Scl_JS()
    End Sub
    '**************************************************************
    ' minmaxの値を求める
    ' min max を求めます[時刻歴用]
    '   xmax  ： [入力]  横軸の最大値
    '   ymax  ： [入力]  加速度の最大値
    '**************************************************************
    Private Sub MK_GKS_MIN_MAX_JS(ByVal xmax As Double, ByVal ymax As Double)

        ' The vertical limits are plus and minus Rymax, the value that CalTool.Mrm_Num returns for
        ' ymax, so zero sits at mid-height; the time range always starts at 0.
        Dim Rymax As Double
        '//加速度の全体の最大値
        Rymax = CalTool.Mrm_Num(ymax)
        '//min-maxの値を求める
        zhx_min = 0
        zhy_min = CType(-Rymax, Single)
        zhx_max = CType(xmax, Single)
        zhy_max = CType(Rymax, Single)


    End Sub
    '**************************************************************
    ' スケーリング
    ' [[物理座標]]
    ' [[論理座標]]
    ' ・横軸のスケーリングを求める(mm->論理座標)
    ' ・縦軸のスケーリングを求める(mm->論理座標)
    '**************************************************************
    Private Sub Mk_GKS_Scl_JS()
        Dim ww As Integer     '//幅
        Dim hh As Integer     '//高さ
        Dim wx As Single      '//幅数直
        Dim hy As Single      '//高さ数直

        ' Both xmax and Rymax must be non-zero or the scales divide by zero; a 400-pixel height
        ' over plus or minus 100 gives zy_scl = 2.
        ww = zzx_max - zzx_min
        hh = zzy_max - zzy_min
        wx = zhx_max - zhx_min
        hy = zhy_max - zhy_min
        zx_scl = ww / wx
        zy_scl = hh / hy

    End Sub

    '********************************************
    ' 枠内の背景色を描く
    '   Pic_bm : ビットマップの型変数
    '   BackColor: 背景色
    '********************************************
    Public Sub Mk_GKS_Frm_BackColor(ByVal Pic_bm As Graphics, _
                                        ByVal BackColor As Color)
        '// 背景色で全てを消す
        Pic_bm.Clear(BackColor)
    End Sub

    '****************************************************************
    ' 軸目盛を表示[時刻歴用]
    '   Pic_bm : ビットマップ変数
    '****************************************************************
    Public Sub Mk_GKS_Frm_JS(ByVal Pic_bm As Graphics, ByVal Tpt As Integer)
        Dim i As Double
        Dim j As Double
        Dim Th As Double
        Dim sx1 As Integer      '// 開始点座標(x)  1
        Dim sy1 As Integer      ' y             1
        Dim sx2 As Integer      '         2
        Dim sy2 As Integer      ' y             2
        Dim xx1 As Single
        Dim yy1 As Single
        Dim xx2 As Single
        Dim yy2 As Single
        '//目盛寸法
        Dim yt_x1 As Integer
        Dim yt_y1 As Integer
        Dim Str_Moji As String
        Dim sl As Integer

        Dim base_j As Double
        '//フォントの定義
        Dim bb As New SolidBrush(Color.FromArgb(Tpt, Color.Black))
        ' Only the label text uses the Tpt alpha, while every grid line uses the opaque light grey
        ' pen.
        Dim font As New Font("ＭＳ ゴシック", 9)
        '//数字の左側の表示幅
        yt_x1 = 60
        ' These offsets must match the ones in Mk_GKS_DSP_JS so that the grid lines up with the
        ' waveform.
        yt_y1 = 10

        '//基数を求める
        base_j = Math.Log10(zhy_max)

        ' The amplitude tick step is the largest power of ten not above zhy_max, so 250 gives
        ' floor(2.39) = 2 and a step of 100; zhy_max must be positive for this logarithm to give a
        ' usable step.
        base_j = System.Math.Floor(base_j)
        j = 10 ^ base_j

        '//0のライン
        xx1 = zhx_min
        ' A full-width line at amplitude 0 marks the mid-height of the frame.
        xx2 = zhx_max
        yy1 = 0
        yy2 = 0

        sx1 = CType(Int((xx1 - zhx_min) * zx_scl) + yt_x1, Integer)
        sy1 = CType(Int((zhy_max - yy1) * zy_scl) + yt_y1, Integer)
        sx2 = CType(Int((xx2 - zhx_min) * zx_scl) + yt_x1, Integer)
        sy2 = CType(Int((zhy_max - yy2) * zy_scl) + yt_y1, Integer)
        Pic_bm.DrawLine(Pens.LightGray, sx1, sy1, sx2, sy2)
        '// 横軸に。目盛（２０秒間隔）
        yy1 = zhy_min
        ' The same full-width line drawn at zhy_min forms the time axis along the frame bottom.
        yy2 = zhy_min
        sx1 = CType(Int((xx1 - zhx_min) * zx_scl) + yt_x1, Integer)
        sy1 = CType(Int((zhy_max - yy1) * zy_scl) + yt_y1, Integer)
        sx2 = CType(Int((xx2 - zhx_min) * zx_scl) + yt_x1, Integer)
        sy2 = CType(Int((zhy_max - yy2) * zy_scl) + yt_y1, Integer)
        Pic_bm.DrawLine(Pens.LightGray, sx1, sy1, sx2, sy2)

        '//横軸(経過時刻)
        For i = zhx_min To zhx_max Step 20
            ' Time ticks fall every 20 seconds from zhx_min, and the tick at 0 is skipped by Th >
            ' 0; each tick is a 5-pixel mark rising from the bottom line.
            Th = i
            If Th > 0 Then
                '//縦軸の描写
                xx1 = CType(Th, Single)
                xx2 = CType(Th, Single)
                yy1 = zhy_min
                yy2 = yy1
                sx1 = CType(Int((xx1 - zhx_min) * zx_scl) + yt_x1, Integer)
                sy1 = CType(Int((zhy_max - yy1) * zy_scl) + yt_y1, Integer)
                sx2 = CType(Int((xx2 - zhx_min) * zx_scl) + yt_x1, Integer)
                sy2 = CType(Int((zhy_max - yy2) * zy_scl) + yt_y1, Integer)
                sy2 = sy1 - 5   '//目盛寸法
                Pic_bm.DrawLine(Pens.LightGray, sx1, sy1, sx2, sy2)

                ' Only multiples of 60 get a label. It sits roughly centred under the tick, 6
                ' pixels below the bottom line, because sy2 lies 5 pixels above it.
                If Th Mod 60 = 0 Then
                    '// 1分間毎に数字表示
                    Str_Moji = CalTool.ValToStr(Th, "0", 2)
                    '//文字列の長さ
                    sl = Len(Str_Moji)
                    '//X軸の時刻
                    Pic_bm.DrawString(Str_Moji, font, bb, sx2 - (sl * font.Size / 4) - 5, sy2 + 11)
                End If
            End If
        Next
        '// 縦軸に目盛
        xx1 = 0
        ' The amplitude axis is a vertical line at time 0, which maps to the 60-pixel left offset,
        ' from the top of the frame to the bottom.
        xx2 = 0
        yy1 = zhy_max
        yy2 = zhy_min
        sx1 = CType(Int((xx1 - zhx_min) * zx_scl) + yt_x1, Integer)
        sy1 = CType(Int((zhy_max - yy1) * zy_scl) + yt_y1, Integer)
        sx2 = CType(Int((xx2 - zhx_min) * zx_scl) + yt_x1, Integer)
        sy2 = CType(Int((zhy_max - yy2) * zy_scl) + yt_y1, Integer)
        Pic_bm.DrawLine(Pens.LightGray, sx1, sy1, sx2, sy2)
        ' Ticks start at zhy_min and step by j, so a range of plus or minus 250 with j = 100 gives
        ' ticks at -250, -150, -50, 50, 150 and 250; zero gets a tick only when zhy_min is a
        ' multiple of j.
        For i = zhy_min To zhy_max Step j
            Th = i
            xx1 = 0
            xx2 = 0
            yy1 = CType(Th, Single)
            yy2 = CType(Th, Single)
            sx1 = CType(Int((xx1 - zhx_min) * zx_scl) + yt_x1, Integer)
            sy1 = CType(Int((zhy_max - yy1) * zy_scl) + yt_y1, Integer)
            sx2 = CType(Int((xx2 - zhx_min) * zx_scl) + yt_x1, Integer)
            sy2 = CType(Int((zhy_max - yy2) * zy_scl) + yt_y1, Integer)
            ' Each tick is 5 pixels long and points right from the axis; its label is drawn at x =
            ' 5, 5 pixels above the tick's height.
            sx2 = sx1 + 5   '//目盛寸法
            Pic_bm.DrawLine(Pens.LightGray, sx1, sy1, sx2, sy2)

            Str_Moji = CalTool.ValToStr(Th, "#0.00", 8)
            sx2 = 5
            Pic_bm.DrawString(Str_Moji, font, bb, sx2, sy1 - 5)
        Next

        bb.Dispose()
        font.Dispose()
    End Sub

    '********************************************
    '  データ表示メインプログラム名[時刻歴波形用]
    '    Pic_bm: ビットマップ変数
    '    DrawColor : 色
    '    Tpt:透過色
    '    ng:カウント数
    '    tx()：横軸  変換されていない生データ
    '    Ac():縦軸　変換されていない生データ
    '********************************************
    Public Sub Mk_GKS_DSP_JS(ByVal Pic_bm As Graphics, _
                                ByVal DrawColor As Color, _
                                ByVal Tpt As Integer, _
                                ByVal ng As Integer, _
                                ByVal tx() As Double, _
                                ByVal Ac() As Double)
        Dim j As Double
        Dim sx1 As Integer      '// 開始点座標(x)  1
        Dim sy1 As Integer      ' y             1
        Dim sx2 As Integer      '         2
        Dim sy2 As Integer      ' y             2
        Dim xx1 As Single
        Dim yy1 As Single
        Dim xx2 As Single
        Dim yy2 As Single
        Dim yt_x1 As Integer
        Dim yt_y1 As Integer
        Dim sw As Integer

        ' The pen takes its alpha from Tpt and is always 1 pixel wide.
        Dim BmPen As New Pen(Color.FromArgb(Tpt, DrawColor), 1)
        BmPen.DashStyle = Drawing2D.DashStyle.Solid
        '//フォントの定義
        Dim font As New Font("ＭＳ Ｐゴシック", 9)

        yt_x1 = 60
        yt_y1 = 10
        ' Nothing is drawn when there are no points, and with a single point the loop does not
        ' run.
        If ng = 0 Then
            GoTo Err_M1         ' リターンでの終了
        End If

        j = 0

        ' The first point is read before the loop, and each step carries its end point forward as
        ' the next start, so points 0 to ng - 1 are joined in order.
        xx1 = CType(tx(CType(j, Integer)), Single)
        yy1 = CType(Ac(CType(j, Integer)), Single)
        For j = 1 To ng - 1
            xx2 = CType(tx(CType(j, Integer)), Single)
            yy2 = CType(Ac(CType(j, Integer)), Single)

            ' Values are plotted linearly with no logarithms; a segment is drawn only when
            ' CalTool.funCal_lsoto returns 0 for it.
            sw = CalTool.funCal_lsoto(xx1, yy1, xx2, yy2, zhx_min, zhy_min, zhx_max, zhy_max)
            If sw = 0 Then
                '//世界座標(mm)からスクリーン座標へ
                sx1 = CType(Int((xx1 - zhx_min) * zx_scl) + yt_x1, Integer)
                sy1 = CType(Int((zhy_max - yy1) * zy_scl) + yt_y1, Integer)
                sx2 = CType(Int((xx2 - zhx_min) * zx_scl) + yt_x1, Integer)
                sy2 = CType(Int((zhy_max - yy2) * zy_scl) + yt_y1, Integer)
                '// 折れ線を描写
                Pic_bm.DrawLine(BmPen, sx1, sy1, sx2, sy2)

            End If

            ' The end point is carried forward even when its segment was skipped, so the next
            ' segment still starts from this point.
            xx1 = xx2
            yy1 = yy2
        Next

Err_M1:
        BmPen.Dispose()
        font.Dispose()
    End Sub


    '********************************************************
    '  表側のヘッダー
    '********************************************************
    Public Sub MK_GKS_DSP_DList(ByVal Pic_bm As Graphics, _
                                ByVal MColor As Color, _
                                ByVal Moji As String, _
                                ByVal num As Integer, _
                                ByVal ymax As Double)
        ' Writes three 11-point lines at y 10, 30 and 50 giving the file name, the point count and
        ' the maximum acceleration; ymax is printed as passed in, with no formatting.
        Dim B As New SolidBrush(Color.FromArgb(255, MColor))
        Dim font As New Font("ＭＳ Ｐゴシック", 11)
        Pic_bm.DrawString("　ファイル名 : " & Moji, font, B, 10, 10)
        Pic_bm.DrawString("　　データ数 : " & num.ToString & "(個)", font, B, 10, 30)
        Pic_bm.DrawString("加速度最大値 : " & ymax & "(gal)", font, B, 10, 50)
        B.Dispose()
        font.Dispose()

    End Sub


    '********************************************************
    '  文字の描写(座標指定)
    '********************************************************
    Public Sub MK_GKS_DSP_Mj(ByVal Pic_bm As Graphics, _
                                      ByVal MColor As Color, _
                                      ByVal Moji As String)

        ' The text always goes at (10, 10), the same spot as the header's file-name line, in an
        ' opaque colour.
        Dim B As New SolidBrush(Color.FromArgb(255, MColor))
        Dim font As New Font("ＭＳ Ｐゴシック", 11)

        Pic_bm.DrawString(Moji, font, B, 10, 10)

        B.Dispose()
        font.Dispose()
    End Sub

#End Region

End Class
